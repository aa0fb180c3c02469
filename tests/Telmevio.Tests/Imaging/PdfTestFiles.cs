using System;
using System.IO;
using System.Linq;
using System.Text;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using Telmevio.Common;

namespace Telmevio.Tests.Imaging
{
    /// <summary>
    /// Makes the PDFs the imaging tests work on (PDFsharp over Debian's DejaVu fonts) and reads them back (PdfPig).
    /// </summary>
    internal static class PdfTestFiles
    {
        private class DejaVuFontResolver : IFontResolver
        {
            public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
            {
                return new FontResolverInfo(familyName.Replace(" ", string.Empty));
            }

            public byte[] GetFont(string faceName)
            {
                return File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/" + faceName + ".ttf");
            }
        }

        static PdfTestFiles()
        {
            if (GlobalFontSettings.FontResolver == null)
                GlobalFontSettings.FontResolver = new DejaVuFontResolver();
        }

        /// <summary>
        /// A new PDF in a fresh temporary folder; draw(graphics, pageIndex) fills each A4 page.
        /// </summary>
        public static string Create(int pages, Action<XGraphics, int> draw)
        {
            return Create("background.pdf", pages, draw);
        }

        public static string Create(string name, int pages, Action<XGraphics, int> draw, bool compress = true)
        {
            var path = Path.Combine(FileSystem.GetUniqueTemporaryDirectory(true), name);
            var document = new PdfSharp.Pdf.PdfDocument();
            document.Options.CompressContentStreams = compress;
            for (int i = 0; i < pages; i++)
                using (var graphics = XGraphics.FromPdfPage(document.AddPage()))
                    draw(graphics, i);
            document.Save(path);
            return path;
        }

        /// <summary>
        /// A PDF whose pages each show one text at 1 inch from the left, on a baseline 100 pt from the top.
        /// </summary>
        public static string Create(string name, params string[] pageTexts)
        {
            return Create(name, pageTexts.Length, (g, i) => Text(g, pageTexts[i], 72, 100));
        }

        public static void Text(XGraphics graphics, string text, double x, double baseline, string family = "DejaVu Sans")
        {
            graphics.DrawString(text, new XFont(family, 14), XBrushes.Black, x, baseline);
        }

        /// <summary>
        /// The text of each page as PdfPig reads it.
        /// </summary>
        public static string[] PageTexts(string path, string password = "")
        {
            using (var document = UglyToad.PdfPig.PdfDocument.Open(path, new UglyToad.PdfPig.ParsingOptions { Password = password }))
                return document.GetPages().Select(p => p.Text).ToArray();
        }

        /// <summary>
        /// Replaces bytes of a file by bytes of the same length (offsets stay valid).
        /// </summary>
        public static void Damage(string path, string text, string replacement)
        {
            var latin1 = Encoding.GetEncoding(28591);
            File.WriteAllBytes(path, latin1.GetBytes(latin1.GetString(File.ReadAllBytes(path)).Replace(text, replacement)));
        }
    }
}
