// Stand-in for the Vintasoft Imaging SDK (not served): Vintasoft.Imaging.Pdf.Drawing.PdfGraphics, drawing onto a PDF
// page in page space (points, origin bottom left), handed on to PDFsharp's XGraphics and XPdfForm.
using System;
using System.Drawing;
using PdfSharp.Drawing;
using Vintasoft.Imaging.Pdf.Tree;

namespace Vintasoft.Imaging.Pdf.Drawing
{
    /// <summary>
    /// Draws onto a page over its content.
    /// </summary>
    public class PdfGraphics : IDisposable
    {
        private readonly XGraphics _graphics;
        private readonly RectangleF _mediaBox;
        private float _scaleX = 1, _scaleY = 1;

        internal PdfGraphics(PdfPage page)
        {
            _mediaBox = page.MediaBox;
            _graphics = XGraphics.FromPdfPage(page.Page, XGraphicsPdfPageOptions.Append);
        }

        /// <summary>
        /// Scales what is drawn later (about the page-space origin).
        /// </summary>
        public void ScaleTransform(float scaleX, float scaleY)
        {
            _scaleX *= scaleX;
            _scaleY *= scaleY;
        }

        /// <summary>
        /// Draws the crop box of a page of another document, as a form XObject, into a rectangle in page space.
        /// </summary>
        public void DrawPageAsForm(PdfPage page, RectangleF rect)
        {
            float x = rect.X * _scaleX, y = rect.Y * _scaleY, width = rect.Width * _scaleX, height = rect.Height * _scaleY;
            // XGraphics counts from the top left of the media box, downwards.
            _graphics.DrawImage(page.Document.GetForm(page.Index), x - _mediaBox.Left, _mediaBox.Bottom - (y + height), width, height);
        }

        /// <summary>
        /// Ends drawing; the drawing is written into the page.
        /// </summary>
        public void Dispose()
        {
            _graphics.Dispose();
        }
    }
}
