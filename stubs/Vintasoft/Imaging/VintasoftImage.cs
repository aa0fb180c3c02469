// Part of the stand-in for the Vintasoft Imaging SDK (not served): one page of an image file. Raster pages are held
// as System.Drawing bitmaps; PDF pages are rendered by poppler's pdftoppm at the page's rendering resolution.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Vintasoft.Imaging.Codecs.Decoders;
using Vintasoft.Imaging.Codecs.Encoders;

namespace Vintasoft.Imaging
{
    /// <summary>
    /// One image (or one page of a multi-page file).
    /// </summary>
    public class VintasoftImage : IDisposable
    {
        #region Private Variables

        /// <summary>Resolution at which PDF pages are rendered when no rendering settings are set.</summary>
        private const float DefaultPdfResolution = 96;

        private Bitmap _bitmap;
        private int _bitsPerPixel;
        private Resolution _resolution;
        private byte[] _pdf;
        private RenderingSettings _renderingSettings;
        private float _renderedResolution;
        private bool _loadingError;
        private string _loadingErrorString = string.Empty;

        #endregion

        #region Constructors

        /// <summary>
        /// Loads the first page of an image or PDF file.
        /// </summary>
        public VintasoftImage(string file)
        {
            var pages = ImageLoader.Load(File.ReadAllBytes(file), Path.GetFullPath(file));
            for (var i = 1; i < pages.Count; i++)
                pages[i].Dispose();
            var first = pages[0];
            _bitmap = first._bitmap;
            _bitsPerPixel = first._bitsPerPixel;
            _resolution = first._resolution;
            _pdf = first._pdf;
            SourceInfo = first.SourceInfo;
            SourcePdfFile = first.SourcePdfFile;
        }

        /// <summary>A raster page.</summary>
        internal VintasoftImage(Bitmap bitmap, int bitsPerPixel, Resolution resolution, string decoderName)
        {
            _bitmap = bitmap;
            _bitsPerPixel = bitsPerPixel;
            _resolution = resolution;
            SourceInfo = new ImageSourceInfo(decoderName);
        }

        /// <summary>A page of a PDF document, rendered when its pixels are first needed.</summary>
        internal VintasoftImage(byte[] pdf, string pdfFile, int pageIndex)
        {
            _pdf = pdf;
            _bitsPerPixel = 24;
            SourcePdfFile = pdfFile;
            SourcePageIndex = pageIndex;
            SourceInfo = new ImageSourceInfo("Pdf");
        }

        #endregion

        #region Properties

        /// <summary>The PDF file the page comes from (null when not from a PDF file).</summary>
        internal string SourcePdfFile { get; }

        /// <summary>The 0-based page index in the source file.</summary>
        internal int SourcePageIndex { get; }

        /// <summary>Width in pixels.</summary>
        public int Width => Bitmap.Width;

        /// <summary>Height in pixels.</summary>
        public int Height => Bitmap.Height;

        /// <summary>Bits per pixel of the image data (1 for bitonal images).</summary>
        public int BitsPerPixel => _bitsPerPixel;

        /// <summary>Resolution of the image (of the rendering, for PDF pages).</summary>
        public Resolution Resolution
        {
            get
            {
                if (_pdf != null)
                    return new Resolution(RenderResolution.Horizontal, RenderResolution.Vertical);
                return _resolution;
            }
        }

        /// <summary>Settings used to render vector pages; raster images ignore them.</summary>
        public RenderingSettings RenderingSettings
        {
            get { return _renderingSettings; }
            set { _renderingSettings = value; }
        }

        /// <summary>Information about where the image comes from.</summary>
        public ImageSourceInfo SourceInfo { get; }

        /// <summary>True when the image could not be loaded or rendered.</summary>
        public bool LoadingError
        {
            get { _ = Bitmap; return _loadingError; }
        }

        /// <summary>Describes the loading error.</summary>
        public string LoadingErrorString
        {
            get { _ = Bitmap; return _loadingErrorString; }
        }

        /// <summary>The pixels (32 bpp ARGB), rendered first for PDF pages.</summary>
        internal Bitmap Bitmap
        {
            get
            {
                if (_pdf != null && (_bitmap == null || _renderedResolution != RenderResolution.Horizontal))
                    Render();
                if (_bitmap == null)
                    throw new ObjectDisposedException(nameof(VintasoftImage));
                return _bitmap;
            }
        }

        private Resolution RenderResolution => _renderingSettings?.Resolution ?? new Resolution(DefaultPdfResolution, DefaultPdfResolution);

        #endregion

        #region Public Functions

        /// <summary>
        /// Returns a copy of the image scaled to fit into the given size.
        /// </summary>
        public VintasoftImage GetThumbnail(Size size)
        {
            var scale = Math.Min(size.Width / (double)Width, size.Height / (double)Height);
            var thumbnail = new Bitmap(Math.Max(1, (int)(Width * scale)), Math.Max(1, (int)(Height * scale)), PixelFormat.Format32bppArgb);
            using (var graphics = Graphics.FromImage(thumbnail))
            {
                graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                graphics.DrawImage(Bitmap, 0, 0, thumbnail.Width, thumbnail.Height);
            }
            return new VintasoftImage(thumbnail, _bitsPerPixel == 1 ? 8 : _bitsPerPixel, Resolution, SourceInfo.DecoderName);
        }

        /// <summary>
        /// Returns a copy of the image as a bitmap; the caller disposes it.
        /// </summary>
        public Bitmap GetAsBitmap()
        {
            var copy = new Bitmap(Bitmap);
            copy.SetResolution(Resolution.Horizontal, Resolution.Vertical);
            return copy;
        }

        /// <summary>
        /// Saves the image with the given encoder.
        /// </summary>
        public void Save(string file, EncoderBase encoder)
        {
            using (var stream = new FileStream(file, FileMode.Create, FileAccess.Write))
                encoder.Save(new List<VintasoftImage> { this }, stream);
        }

        /// <summary>
        /// Releases the pixels.
        /// </summary>
        public void Dispose()
        {
            _bitmap?.Dispose();
            _bitmap = null;
            _pdf = null;
        }

        #endregion

        #region Internal Functions

        /// <summary>
        /// Replaces the pixels (image processing).
        /// </summary>
        internal void SetBitmap(Bitmap bitmap)
        {
            var old = _bitmap;
            _resolution = Resolution;
            _pdf = null;
            _bitmap = bitmap;
            old?.Dispose();
        }

        private void Render()
        {
            var resolution = RenderResolution;
            var messages = new List<string>();
            var files = Pdf.PdfRenderer.RenderPages(_pdf, resolution.Horizontal, SourcePageIndex + 1, SourcePageIndex + 1, messages);
            _bitmap?.Dispose();
            _bitmap = null;
            if (files.Count == 1)
            {
                _bitmap = ImageLoader.ReadBitmap(File.ReadAllBytes(files[0]));
                _loadingError = false;
                _loadingErrorString = string.Empty;
            }
            else
            {
                _bitmap = new Bitmap(1, 1, PixelFormat.Format32bppArgb);
                _loadingError = true;
                _loadingErrorString = string.Join(Environment.NewLine, messages);
            }
            foreach (var file in files)
                File.Delete(file);
            if (files.Count > 0)
                Directory.Delete(Path.GetDirectoryName(files[0]), true);
            _renderedResolution = resolution.Horizontal;
        }

        #endregion
    }

    /// <summary>
    /// Describes the source of an image.
    /// </summary>
    public class ImageSourceInfo
    {
        internal ImageSourceInfo(string decoderName)
        {
            DecoderName = decoderName;
        }

        /// <summary>Name of the decoder that read the image ("Pdf", "Tiff", "Png", "Jpeg", "Bmp", "Gif").</summary>
        public string DecoderName { get; }
    }

    /// <summary>
    /// A horizontal and vertical resolution in dots per inch.
    /// </summary>
    public struct Resolution
    {
        /// <summary>Creates a resolution.</summary>
        public Resolution(float horizontal, float vertical)
        {
            Horizontal = horizontal;
            Vertical = vertical;
        }

        /// <summary>Horizontal resolution.</summary>
        public float Horizontal { get; }

        /// <summary>Vertical resolution.</summary>
        public float Vertical { get; }
    }
}
