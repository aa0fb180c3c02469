/*
 * Builds PNG, bitonal TIFF and PDF inputs in a per-test temporary folder and checks the raster and
 * OCR jobs against them: PDF and TIFF conversion, page splitting, thumbnails, rendering,
 * auto-rotation, region OCR and page matching by OCR or PDF text. Png draws text lines at fixed
 * 100 px steps, and Line returns the rectangle around one such line, so OCR regions line up with
 * the drawn text. Tiff turns PNGs into a multipage Group 4 TIFF with the convert tool. PdfOfWidths
 * gives each page its own width, which PdfPageIndexes turns back into the page's index after a
 * split. TiffWidths reads frame widths so that split and rendered TIFF pages can be told apart.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using Telmevio.Common;
using Telmevio.Imaging;
using Vintasoft.Imaging.Codecs.ImageFiles.Tiff;
using Vintasoft.Imaging.Ocr;
using Xunit;

namespace Telmevio.Tests.Imaging
{
    /// <summary>
    /// The raster and OCR jobs of Telmevio.Imaging on images and PDFs made here.
    /// </summary>
    public class RasterJobsTests
    {
        /// <summary>
        /// Read back by OCR to show that ü, ö, ß, Ä and Ö survive recognition.
        /// </summary>
        private const string Umlauts = "Grüße aus Köln: Straße, Äpfel und Öl.";
        /// <summary>
        /// Mixes letters, digits and punctuation, so a digit whitelist can be shown to keep only
        /// 20240117.
        /// </summary>
        private const string Invoice = "Invoice No. 2024-0117";
        /// <summary>
        /// xUnit makes a new instance for each test, so each test writes its files to its own fresh
        /// folder.
        /// </summary>
        private readonly string _dir = FileSystem.GetUniqueTemporaryDirectory(true);

        #region Files

        /// <summary>A white PNG with one 40 px text line per 100 px, starting at y 60.</summary>
        private string Png(string name, int width, int height, params string[] lines)
        {
            var path = Path.Combine(_dir, name);
            using (var bitmap = new Bitmap(width, height))
            {
                using (var graphics = Graphics.FromImage(bitmap))
                using (var font = new Font("DejaVu Sans", 40, GraphicsUnit.Pixel))
                {
                    // The bitmap is cleared to white before drawing, so a call without lines gives
                    // a blank page, which the fill-rate test uses as the page to drop.
                    graphics.Clear(Color.White);
                    // Line i is drawn at x 60, y 60 + 100 i; for example, the third line is at y
                    // 260, and Line(i) boxes exactly this band.
                    for (var i = 0; i < lines.Length; i++)
                        graphics.DrawString(lines[i], font, Brushes.Black, 60, 60 + i * 100);
                }
                bitmap.Save(path, ImageFormat.Png);
            }
            return path;
        }

        /// <summary>
        /// The box around text line index as Png draws it: for index 1 it spans y 150 to 230 and
        /// encloses the 40 px text drawn from y 160; at 1160 px wide from x 40, it fits the 1240 px
        /// pages it is used with.
        /// </summary>
        private static Rectangle Line(int index) => new Rectangle(40, 50 + index * 100, 1160, 80);

        /// <summary>A bitonal CCITT G4 TIFF of the given PNGs (imagemagick).</summary>
        private string Tiff(string name, params string[] pngs)
        {
            var path = Path.Combine(_dir, name);
            // Each path is quoted, so names with spaces pass as single arguments; -monochrome
            // makes the pages one bit per pixel, as Group 4 compression needs, and WaitForExit
            // makes sure the TIFF is written before its path is returned.
            using (var process = Process.Start("/usr/bin/convert", string.Join(" ", pngs.Select(p => "\"" + p + "\"")) + " -monochrome -compress Group4 \"" + path + "\""))
                process.WaitForExit();
            return path;
        }

        /// <summary>A PDF whose page i is 200 + 20 i points wide, with a black bar.</summary>
        private static string PdfOfWidths(int pages)
        {
            // Each page gets a distinct width, so a page can be identified after splitting without
            // reading its content; for example, page 3 is 200 + 60 = 260 points wide.
            return PdfTestFiles.Create("widths.pdf", pages, (g, i) =>
            {
                g.PdfPage.Width = XUnit.FromPoint(200 + 20 * i);
                g.PdfPage.Height = XUnit.FromPoint(150);
                g.DrawRectangle(XBrushes.Black, 10, 10, 50, 50);
            });
        }

        /// <summary>
        /// Inverts PdfOfWidths: a 240-point page gives (240 − 200) / 20 = 2, and Math.Round absorbs
        /// small floating-point error in the stored width.
        /// </summary>
        private static int[] PdfPageIndexes(string pdf)
        {
            using (var document = UglyToad.PdfPig.PdfDocument.Open(pdf))
                return document.GetPages().Select(p => (int)Math.Round((p.Width - 200) / 20)).ToArray();
        }

        private static int[] TiffWidths(string tiff)
        {
            using (var image = Image.FromFile(tiff))
            {
                var widths = new int[image.GetFrameCount(FrameDimension.Page)];
                for (var i = 0; i < widths.Length; i++)
                {
                    // Switching the active frame makes Width report that page's width.
                    image.SelectActiveFrame(FrameDimension.Page, i);
                    widths[i] = image.Width;
                }
                return widths;
            }
        }

        #endregion

        /// <summary>
        /// With Ignore and Store the text file is skipped, and the two images make two pages; Store
        /// also copies the text file into the store folder. With IgnoreAll and StoreAll one
        /// unconvertible file cancels the whole PDF, and StoreAll copies all three inputs.
        /// </summary>
        [Theory]
        [InlineData(UnconvertibleOption.Ignore, 2, 0)]
        [InlineData(UnconvertibleOption.Store, 2, 1)]
        [InlineData(UnconvertibleOption.IgnoreAll, 0, 0)]
        [InlineData(UnconvertibleOption.StoreAll, 0, 3)]
        public void ConvertToPdf_Files_ConvertsTheConvertibleOnesAndHandlesTheOthersAsTheOptionSays(UnconvertibleOption option, int pages, int copied)
        {
            var text = Path.Combine(_dir, "notes.txt");
            File.WriteAllText(text, "not an image");
            // The strings become TelmevioFile entries through that type's implicit conversion; the
            // middle entry is the only one that is not an image.
            var files = new List<TelmevioFile> { Tiff("a.tif", Png("a.png", 400, 300, "A")), text, Png("b.png", 300, 400, "B") };
            var output = Path.Combine(_dir, "out.pdf");
            var store = Path.Combine(_dir, "store");

            Converter.ConvertToPdf(files, output, false, option, null, store);

            // A missing output file or store folder counts as zero, so the All options need not
            // create them.
            Assert.Equal(pages, File.Exists(output) ? PdfTestFiles.PageTexts(output).Length : 0);
            Assert.Equal(copied, Directory.Exists(store) ? Directory.GetFiles(store).Length : 0);
            // The call marks the file it could not convert.
            Assert.False(files[1].Convertible);
            // The grey page after the bitonal scan keeps its 8-bit samples.
            if (pages > 0)
                using (var pdf = UglyToad.PdfPig.PdfDocument.Open(output))
                    Assert.Equal(8, pdf.GetPage(pages).GetImages().Single().BitsPerComponent);
        }

        [Fact]
        public void ConvertToPdf_File_DropsBlankPagesByFillRate_AndKeepsBitonalPagesAsCcitt()
        {
            // The middle page is a blank white PNG, so after monochrome conversion it has no black
            // pixels.
            var tiff = Tiff("scan.tif", Png("1.png", 600, 400, "One"), Png("2.png", 600, 400), Png("3.png", 600, 400, "Three"));
            var output = Path.Combine(_dir, "scan.pdf");

            // The 0.001 fill-rate threshold drops the blank middle page while both text pages stay
            // above it.
            Converter.ConvertToPdf(tiff, output, false, 0.001f);

            Assert.Equal(2, PdfTestFiles.PageTexts(output).Length);
            // The filter name in the raw PDF bytes shows that the kept bitonal pages were written
            // as CCITT streams.
            Assert.Contains("/CCITTFaxDecode", File.ReadAllText(output));
        }

        [Fact]
        public void ConvertToTiff_DwTiff_Image_WriteThePagesWithTheirCompression()
        {
            var bitonal = Tiff("two.tif", Png("1.png", 300, 200, "1"), Png("2.png", 300, 200, "2"));
            var pdf = PdfOfWidths(2);
            var g4 = Path.Combine(_dir, "g4.tif");
            var jpeg = Path.Combine(_dir, "jpeg.tif");

            // A bitonal TIFF input is expected to keep Group 4 compression on every page.
            Converter.ConvertToTiff(new List<TelmevioFile> { new TelmevioFile { Path = bitonal, Convertible = true } }, g4);
            // Rendered PDF pages are expected to come out as JPEG-compressed TIFF pages.
            Converter.ConvertToTiff(pdf, jpeg);
            // Writes one file per page, named after the target with _1, _2 and so on, and the
            // extension .dwtiff.
            var perPage = Converter.ConvertToDwTiff(pdf, Path.Combine(_dir, "part.tif"));
            var image = Path.Combine(_dir, "image.tif");
            // The returned stream is read as a MemoryStream here; with the flag set, its single
            // page is expected to be Group 4.
            using (var stream = Converter.ConvertToImage(pdf, true))
                File.WriteAllBytes(image, ((MemoryStream)stream).ToArray());

            Assert.Equal(new[] { TiffCompression.Ccitt4, TiffCompression.Ccitt4 }, new TiffFile(g4, true).Pages.Select(p => p.Compression).ToArray());
            Assert.Equal(new[] { TiffCompression.Jpeg, TiffCompression.Jpeg }, new TiffFile(jpeg, true).Pages.Select(p => p.Compression).ToArray());
            // The widths checked next come from 200 / 72 × 300 = 833.3 and 220 / 72 × 300 = 916.7
            // pixels.
            Assert.Equal(new[] { "part_1.dwtiff", "part_2.dwtiff" }, perPage.Select(Path.GetFileName));
            // 200 and 220 points at 300 dpi, rounded up.
            Assert.Equal(new[] { 834, 917 }, perPage.Select(f => TiffWidths(f).Single()).ToArray());
            Assert.Equal(TiffCompression.Ccitt4, new TiffFile(image, true).Pages.Single().Compression);
        }

        [Fact]
        public void SplitFileAtPages_SplitsPdfAndTiffBeforeOrAfterTheSplitPages()
        {
            var pdf = new TelmevioFile { Path = PdfOfWidths(6) };
            var tiff = new TelmevioFile { Path = Tiff("three.tif", Png("1.png", 300, 100, "1"), Png("2.png", 400, 100, "2"), Png("3.png", 500, 100, "3")) };

            // Returns the first page of each run of 2 pages: 0, 2 and 4 for six pages.
            Assert.Equal(new[] { 0, 2, 4 }, Converter.GetPagesToSplit(pdf.Path, 2));
            // With the removing flag set, pages 2 and 4 each start a new part and are dropped
            // themselves, leaving 0–1, 3 and 5.
            var before = Converter.SplitFileAtPages(pdf, new List<int> { 2, 4 }, true);
            // Splitting after pages 1 and 3 and keeping them gives three pairs.
            var after = Converter.SplitFileAtPages(pdf, new List<int> { 1, 3 }, false, true);
            // Splitting after pages 1 and 3 and dropping them turns the pairs 0–1, 2–3 and 4–5
            // into 0, 2 and 4–5.
            var afterRemoved = Converter.SplitFileAtPages(pdf, new List<int> { 1, 3 }, true, true);
            // With the defaults the TIFF splits before its second page and keeps it; the widths
            // 300, 400 and 500 identify the pages.
            var tiffParts = Converter.SplitFileAtPages(tiff, new List<int> { 1 });

            Assert.Equal(new[] { "0,1", "3", "5" }, before.Select(f => string.Join(",", PdfPageIndexes(f.Path))));
            Assert.Equal(new[] { "0,1", "2,3", "4,5" }, after.Select(f => string.Join(",", PdfPageIndexes(f.Path))));
            Assert.Equal(new[] { "0", "2", "4,5" }, afterRemoved.Select(f => string.Join(",", PdfPageIndexes(f.Path))));
            Assert.Equal(new[] { "300", "400,500" }, tiffParts.Select(f => string.Join(",", TiffWidths(f.Path))));
        }

        [Fact]
        public void GetThumbnail_FitsTheSize_AndGetImage_RendersThePdfAt300Dpi()
        {
            var pdf = new TelmevioFile { Path = PdfTestFiles.Create("a4.pdf", "Seite 1") };

            // The thumbnail keeps the page's aspect ratio, so a portrait page is fitted to 100 px
            // by its height and comes out 70 px wide.
            using (var thumbnail = Converter.GetThumbnail(pdf, new Size(100, 100)))
            // A viewer holds the PDF open and lets others only read it.
            using (new FileStream(pdf.Path, FileMode.Open, FileAccess.Read, FileShare.Read))
            using (var image = Converter.GetImage(pdf))
            {
                Assert.Equal(new Size(70, 100), thumbnail.Size);
                // At 300 dpi, 2480 px corresponds to a page 595 points wide.
                Assert.Equal(2480, image.Width);
            }
        }

        [Fact]
        public void AutoRotate_TurnsAPageLyingOnItsSideUpright()
        {
            // Six lines alternating the two strings fill a portrait page; rotating it by 90° then
            // leaves the text on its side and the page landscape, 1754 × 1240.
            var path = Png("page.png", 1240, 1754, Umlauts, Invoice, Umlauts, Invoice, Umlauts, Invoice);
            using (var bitmap = new Bitmap(path))
            {
                bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
                bitmap.Save(path, ImageFormat.Png);
            }

            // The result is read below as the path of the corrected image.
            var result = Converter.AutoRotate(path);

            using (var upright = new Bitmap(result))
                Assert.True(upright.Height > upright.Width);
            // The first text line starts at y 60, so the top 300 px of an upright page hold the
            // first Umlauts line.
            Assert.Contains("Köln", OCR.RecognizeRegion(result, new Rectangle(0, 0, 1240, 300)));
        }

        [Fact]
        public void RecognizeRegion_ReadsUmlautsAndWhitelistedCharacters_RecognizeRegions_LeavesOutEmptyRegions()
        {
            var path = Png("text.png", 1240, 400, Umlauts, Invoice);
            // Builds a German OCR request for one rectangle; the language is set both on the
            // request and on its region.
            Func<Rectangle, TelmevioOcr> region = r => new TelmevioOcr { Language = OcrLanguage.Deu, Region = new RecognitionRegion(new RegionOfInterest(r), OcrLanguage.Deu) };

            // Line(2) lies below the two drawn lines and holds no text.
            var regions = OCR.RecognizeRegions(new TelmevioFile { Path = path },
                new Dictionary<string, TelmevioOcr> { { "greeting", region(Line(0)) }, { "invoice", region(Line(1)) }, { "empty", region(Line(2)) } });

            Assert.Equal(Umlauts, OCR.RecognizeRegion(path, Line(0)));
            // The whitelist limits recognition to digits, so the letters, the dot and the hyphen
            // of the invoice text are dropped.
            Assert.Equal("20240117", OCR.RecognizeRegion(path, Line(1), "0123456789"));
            // The empty region gets no entry at all rather than an empty value.
            Assert.Equal(new[] { "greeting", "invoice" }, regions.Keys);
            Assert.Equal(Invoice, regions["invoice"].Value);
        }

        /// <summary>
        /// Static, so the PDF is made once and shared by all rows of the theory, each of which runs
        /// on a new instance.
        /// </summary>
        private static string _matchPdf;

        /// <summary>
        /// The pages read "Invoice 4711", empty, "Invoice 4711" and "Credit 0815". None keeps every
        /// page with text, and Empty keeps the page without. The ApplyFilter row first cuts the
        /// text down to its \d+ match (4711 or 0815) and then compares. ValueChanged gives 0 and 3:
        /// the empty page 1 is not a change, and page 2 repeats page 0's text.
        /// </summary>
        [Theory]
        [InlineData(MatchRule.None, "", null, new[] { 0, 2, 3 })]
        [InlineData(MatchRule.Empty, "", null, new[] { 1 })]
        [InlineData(MatchRule.Exact, "Invoice 4711", null, new[] { 0, 2 })]
        [InlineData(MatchRule.Exact | MatchRule.IgnoreWhitespaces | MatchRule.IgnoreCase, "invoice4711", null, new[] { 0, 2 })]
        [InlineData(MatchRule.Contains, "Credit", null, new[] { 3 })]
        [InlineData(MatchRule.Exact | MatchRule.ApplyFilter, "0815", @"\d+", new[] { 3 })]
        [InlineData(MatchRule.ValueChanged, "", null, new[] { 0, 3 })]
        public void GetPagesMatchingOcr_And_GetPagesMatchingText_FollowTheMatchRule(MatchRule rule, string value, string regex, int[] pages)
        {
            _matchPdf = _matchPdf ?? PdfTestFiles.Create("match.pdf", "Invoice 4711", "", "Invoice 4711", "Credit 0815");
            var file = new TelmevioFile { Path = _matchPdf };
            // The text line of each page, in 300 dpi pixels.
            var ocr = new TelmevioOcr { Language = OcrLanguage.Deu, Region = new RecognitionRegion(new RegionOfInterest(250, 330, 1700, 130), OcrLanguage.Deu) };

            List<TelmevioOcr> read, text;
            // The OCR and PDF-text matchers get the same arguments and must report the same pages.
            var byOcr = OCR.GetPagesMatchingOcr(file, ocr, value, rule, regex, "", false, out read);
            var byText = new PdfTextExtraction().GetPagesMatchingText(file, ocr, value, rule, regex, out text);

            Assert.Equal(pages, byOcr);
            Assert.Equal(pages, byText);
            // read holds one result per reported page.
            Assert.Equal(pages.Length, read.Count);
        }

        [Fact]
        public void GetPagesMatchingOcr_FailsWhenTheOcrEngineCannotStart()
        {
            var file = new TelmevioFile { Path = PdfOfWidths(1) };
            var ocr = new TelmevioOcr { Language = OcrLanguage.Deu, Region = new RecognitionRegion(new RegionOfInterest(0, 0, 300, 300), OcrLanguage.Deu) };
            // Saved first so the finally block can restore it; the variable is process-wide, and
            // other OCR tests in the process read it.
            var prefix = Environment.GetEnvironmentVariable("TESSDATA_PREFIX");
            // tesseract finds no language data in an empty folder.
            Environment.SetEnvironmentVariable("TESSDATA_PREFIX", _dir);
            try
            {
                Assert.ThrowsAny<InvalidOperationException>(() => OCR.GetPagesMatchingOcr(file, ocr, "", MatchRule.Empty, null, ""));
            }
            finally
            {
                Environment.SetEnvironmentVariable("TESSDATA_PREFIX", prefix);
            }
        }
    }
}
