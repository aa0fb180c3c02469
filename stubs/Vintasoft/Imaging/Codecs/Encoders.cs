// Part of the stand-in for the Vintasoft Imaging SDK (not served): encoders that save images. TIFF is written with
// BitMiracle.LibTiff.NET, image-only PDF with PDFsharp, single raster images with System.Drawing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using BitMiracle.LibTiff.Classic;
using PdfSharp.Drawing;
using Vintasoft.Imaging.Codecs.ImageFiles.Tiff;
using Vintasoft.Imaging.Pdf;

namespace Vintasoft.Imaging.Codecs.Encoders
{
    /// <summary>
    /// Base of all encoders.
    /// </summary>
    public abstract class EncoderBase : IDisposable
    {
        /// <summary>Name of the format ("Pdf", "Tiff", "Png", ...).</summary>
        public abstract string Name { get; }

        /// <summary>Writes the images to the stream.</summary>
        internal abstract void Save(IList<VintasoftImage> images, Stream stream);

        /// <summary>Releases the encoder.</summary>
        public void Dispose() { }

        /// <summary>
        /// Reads the pixels of an image as 32 bpp ARGB words, row by row.
        /// </summary>
        internal static int[] GetPixels(VintasoftImage image)
        {
            var bitmap = image.Bitmap;
            var pixels = new int[bitmap.Width * bitmap.Height];
            var locked = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            for (var y = 0; y < bitmap.Height; y++)
                Marshal.Copy(locked.Scan0 + y * locked.Stride, pixels, y * bitmap.Width, bitmap.Width);
            bitmap.UnlockBits(locked);
            return pixels;
        }

        /// <summary>Luminance (0..255) of an ARGB word, transparent pixels counting as white.</summary>
        internal static int Luminance(int argb)
        {
            var alpha = (argb >> 24) & 0xFF;
            var r = (argb >> 16) & 0xFF;
            var g = (argb >> 8) & 0xFF;
            var b = argb & 0xFF;
            return (255 * (255 - alpha) + (r * 299 + g * 587 + b * 114) / 1000 * alpha) / 255;
        }
    }

    /// <summary>
    /// Event data for the saving of one image.
    /// </summary>
    public class ImageSavingEventArgs : EventArgs
    {
        internal ImageSavingEventArgs(VintasoftImage image)
        {
            Image = image;
        }

        /// <summary>The image about to be saved.</summary>
        public VintasoftImage Image { get; }
    }

    /// <summary>
    /// Creates encoders from file names.
    /// </summary>
    public static class AvailableEncoders
    {
        /// <summary>
        /// Returns an encoder for the format that the file name's extension names.
        /// </summary>
        public static EncoderBase CreateEncoder(string fileName)
        {
            switch (Path.GetExtension(fileName).ToLowerInvariant())
            {
                case ".pdf":
                    return new PdfEncoder(true, PdfImageCompression.Auto);
                case ".tif":
                case ".tiff":
                case ".dwtiff":
                    return new TiffEncoder(true);
                case ".png":
                    return new RasterEncoder("Png", ImageFormat.Png);
                case ".jpg":
                case ".jpeg":
                    return new RasterEncoder("Jpeg", ImageFormat.Jpeg);
                case ".bmp":
                    return new RasterEncoder("Bmp", ImageFormat.Bmp);
                case ".gif":
                    return new RasterEncoder("Gif", ImageFormat.Gif);
                default:
                    throw new NotSupportedException("No encoder for " + fileName);
            }
        }
    }

    /// <summary>
    /// Saves one image in a single-page raster format (PNG, JPEG, BMP, GIF).
    /// </summary>
    internal class RasterEncoder : EncoderBase
    {
        private readonly ImageFormat _format;

        internal RasterEncoder(string name, ImageFormat format)
        {
            Name = name;
            _format = format;
        }

        public override string Name { get; }

        internal override void Save(IList<VintasoftImage> images, Stream stream)
        {
            using (var bitmap = images[0].GetAsBitmap())
                bitmap.Save(stream, _format);
        }
    }

    #region PDF

    /// <summary>
    /// Settings of the PDF encoder.
    /// </summary>
    public class PdfEncoderSettings
    {
        /// <summary>Write a PDF/A-1b file.</summary>
        public bool PdfACompatible { get; set; }

        /// <summary>Compression of the page images.</summary>
        public PdfImageCompression Compression { get; set; }
    }

    /// <summary>
    /// Writes images into an image-only PDF, one page per image (through PDFsharp).
    /// </summary>
    public class PdfEncoder : EncoderBase
    {
        /// <summary>Creates the encoder.</summary>
        public PdfEncoder(bool createNewFile, PdfImageCompression compression)
        {
            Settings = new PdfEncoderSettings { Compression = compression };
        }

        /// <summary>"Pdf".</summary>
        public override string Name => "Pdf";

        /// <summary>The settings.</summary>
        public PdfEncoderSettings Settings { get; }

        /// <summary>Raised before each image is written; handlers may change <see cref="Settings"/>.</summary>
        public event EventHandler<ImageSavingEventArgs> ImageSaving;

        internal override void Save(IList<VintasoftImage> images, Stream stream)
        {
            using (var document = new PdfSharp.Pdf.PdfDocument())
            {
                foreach (var image in images.ToList())
                {
                    ImageSaving?.Invoke(this, new ImageSavingEventArgs(image));
                    var resolution = image.Resolution;
                    var page = document.AddPage();
                    page.Width = XUnit.FromPoint(image.Width * 72.0 / (resolution.Horizontal > 0 ? resolution.Horizontal : 96));
                    page.Height = XUnit.FromPoint(image.Height * 72.0 / (resolution.Vertical > 0 ? resolution.Vertical : 96));
                    var bitonal = (Settings.Compression & PdfImageCompression.CcittFaxG42D) != 0
                        || (Settings.Compression == PdfImageCompression.Auto && image.BitsPerPixel == 1);
                    using (var data = Encode(image, Settings.Compression, bitonal))
                    using (var picture = XImage.FromStream(data))
                    using (var graphics = XGraphics.FromPdfPage(page))
                        graphics.DrawImage(picture, 0, 0, page.Width.Point, page.Height.Point);
                    if (bitonal && (Settings.Compression & PdfImageCompression.Jpeg) == 0)
                        UseCcittG4(page, image);
                }
                // PDFsharp checks the drawing of a PDF/A document for structure, so PDF/A is set once the pages are drawn.
                if (Settings.PdfACompatible)
                    document.SetPdfA();
                document.Save(stream, false);
            }
        }

        /// <summary>
        /// Encodes the image for PDFsharp: JPEG (DCT), a 1-bit BMP (written as CCITT fax or Flate) or a 24-bit BMP (Flate).
        /// </summary>
        private static Stream Encode(VintasoftImage image, PdfImageCompression compression, bool bitonal)
        {
            var result = new MemoryStream();
            if ((compression & PdfImageCompression.Jpeg) != 0)
            {
                var codec = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
                var parameters = new EncoderParameters(1);
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90L);
                image.Bitmap.Save(result, codec, parameters);
            }
            else
                WriteBmp(image, bitonal, result);
            result.Position = 0;
            return result;
        }

        /// <summary>
        /// Replaces the data of the page's 1-bit image (which PDFsharp wrote with its own filter) by CCITT G4 data.
        /// </summary>
        private static void UseCcittG4(PdfSharp.Pdf.PdfPage page, VintasoftImage image)
        {
            var xObjects = page.Resources.Elements.GetDictionary("/XObject");
            foreach (var item in xObjects.Elements.Values)
            {
                var picture = (PdfSharp.Pdf.PdfDictionary)((PdfSharp.Pdf.Advanced.PdfReference)item).Value;
                var parameters = new PdfSharp.Pdf.PdfDictionary();
                parameters.Elements["/K"] = new PdfSharp.Pdf.PdfInteger(-1);
                parameters.Elements["/Columns"] = new PdfSharp.Pdf.PdfInteger(image.Width);
                parameters.Elements["/Rows"] = new PdfSharp.Pdf.PdfInteger(image.Height);
                picture.Elements.Clear();
                picture.Elements["/Type"] = new PdfSharp.Pdf.PdfName("/XObject");
                picture.Elements["/Subtype"] = new PdfSharp.Pdf.PdfName("/Image");
                picture.Elements["/Width"] = new PdfSharp.Pdf.PdfInteger(image.Width);
                picture.Elements["/Height"] = new PdfSharp.Pdf.PdfInteger(image.Height);
                picture.Elements["/BitsPerComponent"] = new PdfSharp.Pdf.PdfInteger(1);
                picture.Elements["/ColorSpace"] = new PdfSharp.Pdf.PdfName("/DeviceGray");
                picture.Elements["/Filter"] = new PdfSharp.Pdf.PdfName("/CCITTFaxDecode");
                picture.Elements["/DecodeParms"] = parameters;
                picture.Stream.Value = TiffEncoder.EncodeG4(image);
                picture.Elements["/Length"] = new PdfSharp.Pdf.PdfInteger(picture.Stream.Length);
            }
        }

        private static void WriteBmp(VintasoftImage image, bool bitonal, Stream stream)
        {
            int width = image.Width, height = image.Height;
            var pixels = GetPixels(image);
            var rowBytes = ((bitonal ? (width + 7) / 8 : width * 3) + 3) & ~3;
            var palette = bitonal ? 8 : 0;
            var writer = new BinaryWriter(stream);
            writer.Write((byte)'B');
            writer.Write((byte)'M');
            writer.Write(54 + palette + rowBytes * height);
            writer.Write(0);
            writer.Write(54 + palette);
            writer.Write(40);
            writer.Write(width);
            writer.Write(height);
            writer.Write((short)1);
            writer.Write((short)(bitonal ? 1 : 24));
            writer.Write(0);
            writer.Write(rowBytes * height);
            writer.Write((int)(image.Resolution.Horizontal / 0.0254));
            writer.Write((int)(image.Resolution.Vertical / 0.0254));
            writer.Write(bitonal ? 2 : 0);
            writer.Write(0);
            if (bitonal)
            {
                writer.Write(0);
                writer.Write(0x00FFFFFF);
            }
            var row = new byte[rowBytes];
            for (var y = height - 1; y >= 0; y--)
            {
                Array.Clear(row, 0, rowBytes);
                for (var x = 0; x < width; x++)
                {
                    var p = pixels[y * width + x];
                    if (bitonal)
                    {
                        if (Luminance(p) >= 128)
                            row[x >> 3] |= (byte)(0x80 >> (x & 7));
                    }
                    else
                    {
                        var white = 255 - ((p >> 24) & 0xFF);
                        row[x * 3] = (byte)Math.Min(255, (p & 0xFF) + white);
                        row[x * 3 + 1] = (byte)Math.Min(255, ((p >> 8) & 0xFF) + white);
                        row[x * 3 + 2] = (byte)Math.Min(255, ((p >> 16) & 0xFF) + white);
                    }
                }
                writer.Write(row);
            }
            writer.Flush();
        }
    }

    #endregion

    #region TIFF

    /// <summary>
    /// Settings of the TIFF encoder.
    /// </summary>
    public class TiffEncoderSettings
    {
        /// <summary>Compression of the pages.</summary>
        public TiffCompression Compression { get; set; }

        /// <summary>Store the image data in strips (true) or in tiles (false).</summary>
        public bool UseStrips { get; set; } = true;

        /// <summary>Write JPEG-compressed pages as 8-bit grey.</summary>
        public bool SaveJpegAsGrayscale { get; set; }

        /// <summary>JPEG quality (1..100).</summary>
        public int JpegQuality { get; set; } = 90;

        /// <summary>Rows in a strip (0: the whole page in one strip).</summary>
        public int RowsPerStrip { get; set; }
    }

    /// <summary>
    /// Writes images into a multi-page TIFF file (through LibTiff.NET).
    /// </summary>
    public class TiffEncoder : EncoderBase
    {
        private const int TileSize = 256;

        /// <summary>Creates the encoder.</summary>
        public TiffEncoder(bool createNewFile)
        {
        }

        /// <summary>"Tiff".</summary>
        public override string Name => "Tiff";

        /// <summary>The settings.</summary>
        public TiffEncoderSettings Settings { get; } = new TiffEncoderSettings();

        internal override void Save(IList<VintasoftImage> images, Stream stream)
        {
            // LibTiff reads back what it wrote, so the file is built in memory first.
            var buffer = new MemoryStream();
            using (var tiff = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("out", "w", buffer, new TiffStream()))
            {
                for (var page = 0; page < images.Count; page++)
                {
                    WritePage(tiff, images[page], page, images.Count);
                    tiff.WriteDirectory();
                }
            }
            var data = buffer.ToArray();
            stream.Write(data, 0, data.Length);
        }

        /// <summary>
        /// Returns the image as raw CCITT G4 data, as one TIFF strip holds it.
        /// </summary>
        internal static byte[] EncodeG4(VintasoftImage image)
        {
            var encoder = new TiffEncoder(true);
            encoder.Settings.Compression = TiffCompression.Ccitt4;
            var file = new MemoryStream();
            encoder.Save(new List<VintasoftImage> { image }, file);
            file.Position = 0;
            using (var tiff = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("in", "r", file, new TiffStream()))
            {
                var data = new byte[tiff.RawStripSize(0)];
                tiff.ReadRawStrip(0, data, 0, data.Length);
                return data;
            }
        }

        private void WritePage(BitMiracle.LibTiff.Classic.Tiff tiff, VintasoftImage image, int page, int pageCount)
        {
            int width = image.Width, height = image.Height;
            var pixels = GetPixels(image);
            var bitonal = Settings.Compression == TiffCompression.Ccitt4;
            var grey = Settings.Compression == TiffCompression.Jpeg && Settings.SaveJpegAsGrayscale;
            var samples = bitonal || grey ? 1 : 3;
            var rowBytes = bitonal ? (width + 7) / 8 : width * samples;

            tiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
            tiff.SetField(TiffTag.PAGENUMBER, page, pageCount);
            tiff.SetField(TiffTag.IMAGEWIDTH, width);
            tiff.SetField(TiffTag.IMAGELENGTH, height);
            tiff.SetField(TiffTag.BITSPERSAMPLE, bitonal ? 1 : 8);
            tiff.SetField(TiffTag.SAMPLESPERPIXEL, samples);
            tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
            tiff.SetField(TiffTag.PHOTOMETRIC, bitonal ? Photometric.MINISWHITE : grey ? Photometric.MINISBLACK : Photometric.RGB);
            tiff.SetField(TiffTag.COMPRESSION, bitonal ? Compression.CCITTFAX4
                : Settings.Compression == TiffCompression.Jpeg ? Compression.JPEG : Compression.NONE);
            if (Settings.Compression == TiffCompression.Jpeg)
                tiff.SetField(TiffTag.JPEGQUALITY, Settings.JpegQuality);
            tiff.SetField(TiffTag.XRESOLUTION, image.Resolution.Horizontal);
            tiff.SetField(TiffTag.YRESOLUTION, image.Resolution.Vertical);
            tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);

            // Rows of packed samples: 1 bit per pixel (0 = white) or 8-bit grey or RGB.
            var rows = new byte[height][];
            for (var y = 0; y < height; y++)
            {
                var row = rows[y] = new byte[rowBytes];
                for (var x = 0; x < width; x++)
                {
                    var p = pixels[y * width + x];
                    if (bitonal)
                    {
                        if (Luminance(p) < 128)
                            row[x >> 3] |= (byte)(0x80 >> (x & 7));
                    }
                    else if (grey)
                        row[x] = (byte)Luminance(p);
                    else
                    {
                        var white = 255 - ((p >> 24) & 0xFF);
                        row[x * 3] = (byte)Math.Min(255, ((p >> 16) & 0xFF) + white);
                        row[x * 3 + 1] = (byte)Math.Min(255, ((p >> 8) & 0xFF) + white);
                        row[x * 3 + 2] = (byte)Math.Min(255, (p & 0xFF) + white);
                    }
                }
            }

            if (Settings.UseStrips)
            {
                tiff.SetField(TiffTag.ROWSPERSTRIP, Settings.RowsPerStrip > 0 ? Settings.RowsPerStrip : height);
                for (var y = 0; y < height; y++)
                    tiff.WriteScanline(rows[y], y);
                return;
            }

            tiff.SetField(TiffTag.TILEWIDTH, TileSize);
            tiff.SetField(TiffTag.TILELENGTH, TileSize);
            var tileRowBytes = bitonal ? TileSize / 8 : TileSize * samples;
            var tile = new byte[tileRowBytes * TileSize];
            for (var ty = 0; ty < height; ty += TileSize)
            {
                for (var tx = 0; tx < width; tx += TileSize)
                {
                    Array.Clear(tile, 0, tile.Length);
                    var offset = bitonal ? tx / 8 : tx * samples;
                    var count = Math.Min(tileRowBytes, rowBytes - offset);
                    for (var r = 0; r < TileSize && ty + r < height; r++)
                        Buffer.BlockCopy(rows[ty + r], offset, tile, r * tileRowBytes, count);
                    tiff.WriteEncodedTile(tiff.ComputeTile(tx, ty, 0, 0), tile, tile.Length);
                }
            }
        }
    }

    #endregion
}
