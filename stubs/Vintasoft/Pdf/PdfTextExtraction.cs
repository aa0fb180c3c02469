// Stand-in for the Vintasoft Imaging SDK (not served): Vintasoft.Imaging.Pdf.Content.TextExtraction and
// Vintasoft.Imaging.Pdf.Tree.Fonts, the text layer of a PDF page as lines of symbols with their fonts. The glyphs,
// positions and font names are read by PdfPig (see PdfPage.TextRegion).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using Vintasoft.Imaging.Pdf.Tree.Fonts;

namespace Vintasoft.Imaging.Pdf.Content.TextExtraction
{
    /// <summary>
    /// How GetSubregion picks the symbols of a rectangle.
    /// </summary>
    public enum PdfTextSelectionMode
    {
        /// <summary>Symbols whose centre lies inside the rectangle.</summary>
        Region,

        /// <summary>Symbols whose box touches the rectangle.</summary>
        Glyph
    }

    /// <summary>
    /// Text of a page or of a part of it, in lines. Coordinates are page space (points, origin bottom left).
    /// </summary>
    public class PdfTextRegion
    {
        private readonly List<PdfTextRegionSymbol> _symbols;

        internal PdfTextRegion(IEnumerable<PdfTextRegionSymbol> symbols)
        {
            _symbols = symbols.ToList();
            var lines = new List<List<PdfTextRegionSymbol>>();
            foreach (var symbol in _symbols)
            {
                var line = lines.LastOrDefault();
                // Symbols come in content order; a change of baseline by more than half the font size starts a line.
                if (line == null || Math.Abs(line[0].BaseLine - symbol.BaseLine) > symbol.FontSize / 2)
                    lines.Add(line = new List<PdfTextRegionSymbol>());
                line.Add(symbol);
            }
            Lines = lines.Select(l => new PdfTextRegionLine(l.ToArray())).ToArray();
        }

        /// <summary>
        /// The text lines.
        /// </summary>
        public PdfTextRegionLine[] Lines { get; }

        /// <summary>
        /// The text, lines separated by new lines.
        /// </summary>
        public string TextContent
        {
            get { return string.Join(Environment.NewLine, Lines.Select(l => l.TextContent)); }
        }

        /// <summary>
        /// The text inside a rectangle in page space.
        /// </summary>
        public PdfTextRegion GetSubregion(RectangleF rect, PdfTextSelectionMode mode)
        {
            return new PdfTextRegion(_symbols.Where(s => mode == PdfTextSelectionMode.Glyph
                ? rect.IntersectsWith(s.Box)
                : rect.Contains(s.Box.X + s.Box.Width / 2, s.Box.Y + s.Box.Height / 2)));
        }
    }

    /// <summary>
    /// One line of text.
    /// </summary>
    public class PdfTextRegionLine
    {
        internal PdfTextRegionLine(PdfTextRegionSymbol[] symbols)
        {
            Symbols = symbols;
        }

        /// <summary>
        /// The symbols of the line, left to right as drawn.
        /// </summary>
        public PdfTextRegionSymbol[] Symbols { get; }

        /// <summary>
        /// The text of the line; a gap wider than a quarter of the font size reads as a blank.
        /// </summary>
        public string TextContent
        {
            get
            {
                var text = new StringBuilder();
                for (int i = 0; i < Symbols.Length; i++)
                {
                    if (i > 0 && Symbols[i].Box.Left - Symbols[i - 1].Box.Right > Symbols[i].FontSize / 4
                        && !string.IsNullOrWhiteSpace(Symbols[i].Text) && !string.IsNullOrWhiteSpace(Symbols[i - 1].Text))
                        text.Append(' ');
                    text.Append(Symbols[i].Text);
                }
                return text.ToString();
            }
        }
    }

    /// <summary>
    /// One symbol (glyph) of a line.
    /// </summary>
    public class PdfTextRegionSymbol
    {
        internal PdfTextRegionSymbol(string text, RectangleF box, float baseLine, float fontSize, PdfFont font)
        {
            Text = text;
            Box = box;
            BaseLine = baseLine;
            FontSize = fontSize;
            TextSymbol = new PdfTextSymbol(font);
        }

        internal string Text { get; }

        internal RectangleF Box { get; }

        internal float BaseLine { get; }

        internal float FontSize { get; }

        /// <summary>
        /// The symbol as drawn, with its font.
        /// </summary>
        public PdfTextSymbol TextSymbol { get; }

        /// <summary>
        /// The character(s) of the symbol.
        /// </summary>
        public override string ToString()
        {
            return Text;
        }
    }

    /// <summary>
    /// A drawn symbol.
    /// </summary>
    public class PdfTextSymbol
    {
        internal PdfTextSymbol(PdfFont font)
        {
            Font = font;
        }

        /// <summary>
        /// The font the symbol is drawn with.
        /// </summary>
        public PdfFont Font { get; }
    }
}

namespace Vintasoft.Imaging.Pdf.Tree.Fonts
{
    /// <summary>
    /// A font of a PDF document.
    /// </summary>
    public class PdfFont
    {
        internal PdfFont(string fontName)
        {
            FontName = fontName;
        }

        /// <summary>
        /// The font name (/BaseFont), with the subset prefix when the font is a subset.
        /// </summary>
        public string FontName { get; }
    }

    /// <summary>
    /// Supplies font programs that a PDF does not embed when its pages are rendered. Rendering is done by poppler,
    /// which finds such fonts through fontconfig.
    /// </summary>
    public class FontProgramsControllerBase
    {
    }
}
