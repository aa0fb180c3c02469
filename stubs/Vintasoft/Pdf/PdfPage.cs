// Stand-in for the Vintasoft Imaging SDK (not served): Vintasoft.Imaging.Pdf.Tree, the pages of a PDF document
// (PDFsharp 6.2.4 pages; text and images read by PdfPig 0.1.16; rendering by poppler's pdftoppm).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using PdfSharp.Pdf;
using UglyToad.PdfPig.Tokens;
using Vintasoft.Imaging.Pdf.Content.TextExtraction;
using Vintasoft.Imaging.Pdf.Drawing;

namespace Vintasoft.Imaging.Pdf.Tree
{
    /// <summary>
    /// A page of a PDF document. Boxes and sizes are in points (1/72 inch), origin bottom left.
    /// </summary>
    public class PdfPage
    {
        private readonly PdfSharp.Pdf.PdfPage _page;
        private PdfTextRegion _textRegion;

        internal PdfPage(Vintasoft.Imaging.Pdf.PdfDocument document, PdfSharp.Pdf.PdfPage page, int index)
        {
            Document = document;
            _page = page;
            Index = index;
        }

        internal Vintasoft.Imaging.Pdf.PdfDocument Document { get; }

        internal PdfSharp.Pdf.PdfPage Page
        {
            get { return _page; }
        }

        internal int Index { get; }

        /// <summary>
        /// Width and height of the media box.
        /// </summary>
        public SizeF Size
        {
            get { return MediaBox.Size; }
        }

        /// <summary>
        /// The media box.
        /// </summary>
        public RectangleF MediaBox
        {
            get { return ToRectangle(_page.MediaBoxReadOnly); }
        }

        /// <summary>
        /// The crop box (the media box when the page has none).
        /// </summary>
        public RectangleF CropBox
        {
            get { return ToRectangle(_page.EffectiveCropBoxReadOnly); }
        }

        /// <summary>
        /// The resolution of page space: 72 units per inch.
        /// </summary>
        public Resolution DefaultResolution
        {
            get { return new Resolution(72, 72); }
        }

        /// <summary>
        /// The text of the page, in lines of symbols with their fonts. A symbol's box spans its advance on the base line
        /// (not the narrower ink of its glyph), so the gap between two boxes is the space between their advances.
        /// </summary>
        public PdfTextRegion TextRegion
        {
            get
            {
                return _textRegion ?? (_textRegion = new PdfTextRegion(Document.TextSource.GetPage(Index + 1).Letters.Select(l =>
                    new PdfTextRegionSymbol(l.Value,
                        new RectangleF((float)l.StartBaseLine.X, (float)l.BoundingBox.Bottom, (float)(l.EndBaseLine.X - l.StartBaseLine.X), (float)l.BoundingBox.Height),
                        (float)l.StartBaseLine.Y, (float)l.PointSize, Document.GetFont(l.FontName)))));
            }
        }

        /// <summary>
        /// True when the page shows one image and no text.
        /// </summary>
        public bool IsImageOnly
        {
            get
            {
                var page = Document.TextSource.GetPage(Index + 1);
                return page.Letters.Count == 0 && page.GetImages().Count() == 1;
            }
        }

        /// <summary>
        /// The (first) image of the page.
        /// </summary>
        public PdfImageResource BackgroundImage
        {
            get { return new PdfImageResource(Document.TextSource.GetPage(Index + 1).GetImages().First()); }
        }

        /// <summary>
        /// A graphics that draws onto the page over its content.
        /// </summary>
        public PdfGraphics GetGraphics()
        {
            return new PdfGraphics(this);
        }

        /// <summary>
        /// The transform from page space to the pixels of the page rendered at a resolution (origin top left of the
        /// crop box, turned as the page's /Rotate says).
        /// </summary>
        public AffineMatrix GetTrasformFromPageSpaceToImageSpace(Resolution resolution)
        {
            var crop = CropBox;
            var matrix = new Matrix(1, 0, 0, -1, -crop.Left, crop.Bottom);
            matrix.Rotate(_page.Rotate, MatrixOrder.Append);
            var corners = new[] { new PointF(0, 0), new PointF(crop.Width, crop.Height) };
            var rotation = new Matrix();
            rotation.Rotate(_page.Rotate);
            rotation.TransformPoints(corners);
            matrix.Translate(-Math.Min(corners[0].X, corners[1].X), -Math.Min(corners[0].Y, corners[1].Y), MatrixOrder.Append);
            matrix.Scale(resolution.Horizontal / 72, resolution.Vertical / 72, MatrixOrder.Append);
            return new AffineMatrix(matrix);
        }

        /// <summary>
        /// Renders the page at 72 dpi; what the renderer reports goes to the document's runtime messages.
        /// </summary>
        public VintasoftImage Render()
        {
            var messages = new List<string>();
            string file = PdfRenderer.RenderPages(Document.Source, 72, Index + 1, Index + 1, messages).Single();
            foreach (var message in messages)
                Document.AddRuntimeMessage(message.StartsWith("Syntax Warning") ? new PdfRuntimeWarning(message) : (PdfRuntimeMessage)new PdfRuntimeError(message));
            var image = new VintasoftImage(file);
            Directory.Delete(Path.GetDirectoryName(file), true);
            return image;
        }

        private static RectangleF ToRectangle(PdfRectangle box)
        {
            return new RectangleF((float)box.X1, (float)box.Y1, (float)box.Width, (float)box.Height);
        }
    }

    /// <summary>
    /// The pages of a document.
    /// </summary>
    public class PdfPageCollection : IEnumerable<PdfPage>
    {
        private readonly Vintasoft.Imaging.Pdf.PdfDocument _owner;
        private readonly PdfSharp.Pdf.PdfDocument _document;
        private readonly List<PdfPage> _pages;

        internal PdfPageCollection(Vintasoft.Imaging.Pdf.PdfDocument owner, PdfSharp.Pdf.PdfDocument document)
        {
            _owner = owner;
            _document = document;
            _pages = document.Pages.Cast<PdfSharp.Pdf.PdfPage>().Select((p, i) => new PdfPage(owner, p, i)).ToList();
        }

        /// <summary>
        /// The number of pages.
        /// </summary>
        public int Count
        {
            get { return _pages.Count; }
        }

        /// <summary>
        /// The page at an index.
        /// </summary>
        public PdfPage this[int index]
        {
            get { return _pages[index]; }
        }

        /// <summary>
        /// Appends a copy of a page of another document.
        /// </summary>
        public PdfPage Add(PdfPage page)
        {
            return Append(_document.AddPage(page.Document.GetImportPage(page.Index)));
        }

        /// <summary>
        /// Appends a blank page of a size in points.
        /// </summary>
        public PdfPage Add(SizeF size)
        {
            var page = _document.AddPage();
            page.MediaBox = new PdfRectangle(new PdfSharp.Drawing.XRect(0, 0, size.Width, size.Height));
            return Append(page);
        }

        /// <summary>
        /// Enumerates the pages.
        /// </summary>
        public IEnumerator<PdfPage> GetEnumerator()
        {
            return _pages.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private PdfPage Append(PdfSharp.Pdf.PdfPage page)
        {
            var result = new PdfPage(_owner, page, _pages.Count);
            _pages.Add(result);
            return result;
        }
    }

    /// <summary>
    /// The bookmarks (outlines) of a document.
    /// </summary>
    public class PdfBookmarkCollection
    {
        private readonly PdfOutlineCollection _outlines;

        internal PdfBookmarkCollection(PdfOutlineCollection outlines)
        {
            _outlines = outlines;
        }

        /// <summary>
        /// The number of top-level bookmarks.
        /// </summary>
        public int Count
        {
            get { return _outlines.Count; }
        }

        /// <summary>
        /// Removes all bookmarks.
        /// </summary>
        public void Clear()
        {
            _outlines.Clear();
        }
    }

    /// <summary>
    /// An image XObject of a page.
    /// </summary>
    public class PdfImageResource
    {
        private readonly UglyToad.PdfPig.Content.IPdfImage _image;

        internal PdfImageResource(UglyToad.PdfPig.Content.IPdfImage image)
        {
            _image = image;
        }

        /// <summary>
        /// The filters the image data is stored with.
        /// </summary>
        public PdfCompression Compression
        {
            get
            {
                IToken filter;
                if (!_image.ImageDictionary.TryGet(NameToken.Filter, out filter))
                    return PdfCompression.None;
                var names = filter is ArrayToken array ? array.Data.OfType<NameToken>() : new[] { (NameToken)filter };
                var compression = PdfCompression.None;
                foreach (var name in names.Select(n => n.Data))
                {
                    if (name == "CCITTFaxDecode") compression |= PdfCompression.CcittFax;
                    if (name == "FlateDecode") compression |= PdfCompression.Flate;
                    if (name == "LZWDecode") compression |= PdfCompression.Lempel_Ziv_Welch;
                    if (name == "DCTDecode") compression |= PdfCompression.Dct;
                }
                return compression;
            }
        }
    }
}
