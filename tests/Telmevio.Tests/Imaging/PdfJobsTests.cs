/*
 * Tests the PDF jobs of Converter, Pdf, OCR and PdfTextExtraction on files that PdfTestFiles
 * builds in temporary folders, reading the results back as text per page. The assertions check
 * encryption and permission bits, page order after merging, background placement per PdfMergeMode,
 * validation messages for a byte-altered file, and text read from a pixel region. One test adds a
 * font to the static OCR.SupportedDocumentMetadataFonts and removes it in finally, so other tests
 * see the list unchanged.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Telmevio.Common;
using Telmevio.Imaging;
using Xunit;

namespace Telmevio.Tests.Imaging
{
    /// <summary>
    /// The PDF jobs of Telmevio.Imaging on PDFs made here.
    /// </summary>
    public class PdfJobsTests
    {
        [Fact]
        public void ProtectPdfFile_EncryptsWithAesAndWithoutAssembleOrFormFill()
        {
            var path = PdfTestFiles.Create("protect.pdf", "Page one", "Page two");

            // ProtectPdfFile encrypts the file in place at the same path.
            Converter.ProtectPdfFile(path, "s3cret");

            Assert.ThrowsAny<System.Exception>(() => PdfTestFiles.PageTexts(path));
            Assert.Equal(new[] { "Page one", "Page two" }, PdfTestFiles.PageTexts(path, "s3cret"));
            // ISO-8859-1 maps each byte to one character, so the raw file can be read as text, and
            // the plain /Filter name and the /P value of the encryption dictionary can be matched.
            var raw = File.ReadAllText(path, System.Text.Encoding.GetEncoding(28591));
            Assert.Contains("/AESV2", raw);
            // In the PDF standard /P is a signed 32-bit integer whose bits are counted from 1, so
            // 1 << 10 is bit 11 (assemble), 1 << 8 is bit 9 (fill in forms) and 1 << 2 is bit 3
            // (print).
            int permissions = int.Parse(Regex.Match(raw, @"/P\s*(-?\d+)").Groups[1].Value);
            Assert.Equal(0, permissions & (1 << 10));
            Assert.Equal(0, permissions & (1 << 8));
            Assert.NotEqual(0, permissions & (1 << 2));
        }

        [Fact]
        public void MergePdfFiles_KeepsAllPagesInOrder()
        {
            // 11 pages: the merge saves every 10 pages and goes on adding.
            var first = PdfTestFiles.Create("first.pdf", Enumerable.Range(1, 11).Select(i => "A" + i).ToArray());
            var second = PdfTestFiles.Create("second.pdf", "B1");

            // The result should hold first's eleven pages A1..A11 followed by B1.
            var merged = Converter.MergePdfFiles(new List<TelmevioFile> { first, second });

            Assert.Equal(Enumerable.Range(1, 11).Select(i => "A" + i).Concat(new[] { "B1" }), PdfTestFiles.PageTexts(merged));
        }

        [Fact]
        public void IdxCommands_TagIndexDataAndFonts_ReadTheMetadataFont()
        {
            // Only the third page (index 2) starts with ND, and the expected idx result is { 2 };
            // the tag data drops the Field prefix from each key, and each value runs from its
            // first colon to the next field, so "x:y&more" keeps its colon and ampersand.
            string[] metadata = { "Field1:Alpha&Field2:x:y&more&", "", "ND&Field3:Zed" };
            var path = PdfTestFiles.Create("idx.pdf", 3, (g, i) =>
            {
                PdfTestFiles.Text(g, "Visible " + i, 72, 100);
                // The metadata line sits at baseline 800, near the foot of the 842 pt A4 page, in
                // DejaVu Serif, while the visible text uses the default DejaVu Sans.
                PdfTestFiles.Text(g, metadata[i], 72, 800, "DejaVu Serif");
            });
            // The metadata is drawn in DejaVu Serif, which is added to the shared list only for
            // this test.
            OCR.SupportedDocumentMetadataFonts.Add("DejaVu Serif");
            try
            {
                Assert.Equal(new[] { 2 }, OCR.GetNewDocumentPagesFromIdxCommand(path));
                var data = OCR.GetDocumentTagIndexData(path);
                Assert.Equal(new Dictionary<string, string> { { "1", "Alpha" }, { "2", "x:y&more" }, { "3", "Zed" } }, data);
                Assert.Equal(new[] { "DejaVu Sans", "DejaVu Serif" }, OCR.GetFontsFromPdf(path));
            }
            finally
            {
                OCR.SupportedDocumentMetadataFonts.Remove("DejaVu Serif");
            }
        }

        [Theory]
        [InlineData(PdfMergeMode.FirstPageOnly, "BG1", "", "")]
        [InlineData(PdfMergeMode.FollowingPagesOnly, "", "BG1", "BG1")]
        [InlineData(PdfMergeMode.AllPages, "BG1", "BG1", "BG1")]
        [InlineData(PdfMergeMode.FollowingPagesDifferent, "BG1", "BG2", "BG2")]
        public void MergePdf_PutsTheBackgroundsOnThePagesOfTheMode(PdfMergeMode mode, params string[] backgrounds)
        {
            // Both backgrounds are named background.pdf but are written to separate temporary
            // folders.
            var first = PdfTestFiles.Create(1, (g, i) => PdfTestFiles.Text(g, "BG1", 72, 500));
            var following = PdfTestFiles.Create(1, (g, i) => PdfTestFiles.Text(g, "BG2", 72, 500));
            var foreground = PdfTestFiles.Create("fg.pdf", "F1", "F2", "F3");

            var result = Pdf.MergePdf(first, following, foreground, mode, false);

            var texts = PdfTestFiles.PageTexts(result);
            Assert.Equal(3, texts.Length);
            for (int i = 0; i < 3; i++)
            {
                Assert.Contains("F" + (i + 1), texts[i]);
                // The regex returns the first BG marker on the page, or an empty string if there
                // is none.
                Assert.Equal(backgrounds[i], Regex.Match(texts[i], "BG[12]").Value);
            }
        }

        [Fact]
        public void MergePdf_FirstPageOnlyFalse_OverwritesTheForegroundWithTheBackgroundOnEveryPage()
        {
            var background = PdfTestFiles.Create(1, (g, i) => PdfTestFiles.Text(g, "BG1", 72, 500));
            var foreground = PdfTestFiles.Create("fg.pdf", "F1", "F2");

            // This overload returns the foreground's own path, so the result is written over that
            // input, and both of its pages get BG1 from the one-page background.
            Assert.Equal(foreground, Pdf.MergePdf(background, foreground, false, true));

            Assert.All(PdfTestFiles.PageTexts(foreground), t => Assert.Contains("BG1", t));
        }

        [Fact]
        public void Validate_ReportsWarningsAndErrorsOfADamagedFile()
        {
            var clean = PdfTestFiles.Create("clean.pdf", "Fine");
            // Compression is off so that the content stream is plain text in which ") Tj" can be
            // found and replaced.
            var damaged = PdfTestFiles.Create("damaged.pdf", 1, (g, i) => PdfTestFiles.Text(g, "Damaged", 72, 100), false);
            // Each replacement has the same length as the text it replaces, e.g. 17 characters
            // with the padding spaces, so the xref byte offsets stay valid.
            PdfTestFiles.Damage(damaged, "/Subtype/TrueType", "/Subtype/Type1   ");
            PdfTestFiles.Damage(damaged, ") Tj", ") Tx");

            Assert.True(Pdf.Validate(clean, out var cleanWarnings, out var cleanErrors));
            Assert.Empty(cleanWarnings.Concat(cleanErrors));
            Assert.False(Pdf.Validate(damaged, out var warnings, out var errors));
            Assert.Contains(warnings, w => w.Contains("Mismatch between font type and embedded font file"));
            Assert.Contains(errors, e => e.Contains("Unknown operator 'Tx'"));
        }

        [Fact]
        public void GetTextFromRegion_ReadsOnlyTheTextInsideThe300DpiRectangle()
        {
            var path = PdfTestFiles.Create("text.pdf", 1, (g, i) =>
            {
                PdfTestFiles.Text(g, "Invoice 4711", 72, 100);
                PdfTestFiles.Text(g, "1.234,51", 200, 100, "DejaVu Sans Mono");
                PdfTestFiles.Text(g, "Right", 400, 100);
                PdfTestFiles.Text(g, "Total 99", 72, 300);
            });

            // x 60..300 pt, y 79..108 pt from the top, in 300 dpi pixels.
            var region = new Rectangle(250, 330, 1000, 120);
            var text = new PdfTextExtraction().GetTextFromRegion(new TelmevioFile { Path = path }, region);
            string fromStream;
            using (var stream = File.OpenRead(path))
                fromStream = new PdfTextExtraction().GetTextFromRegion(stream, region);

            // The path overload, the stream overload and OCR.ExtractText all return the two words
            // in the region, joined by one space.
            Assert.Equal("Invoice 4711 1.234,51", text);
            Assert.Equal("Invoice 4711 1.234,51", fromStream);
            Assert.Equal("Invoice 4711 1.234,51", OCR.ExtractText(new TelmevioFile { Path = path }, region));
        }
    }
}
