// Part of the stand-in for the Vintasoft Imaging SDK (not served): reads image files into pages. PDF pages are
// counted with PdfPig and rendered later; TIFF pages are read with LibTiff.NET (which keeps their bit depth);
// other formats (PNG, JPEG, BMP, GIF) with System.Drawing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using BitMiracle.LibTiff.Classic;

namespace Vintasoft.Imaging
{
    /// <summary>
    /// Decodes files into <see cref="VintasoftImage"/> pages.
    /// </summary>
    internal static class ImageLoader
    {
        /// <summary>
        /// Decodes all pages of a file held in memory; path is the file it came from (or null).
        /// </summary>
        internal static List<VintasoftImage> Load(byte[] data, string path)
        {
            var pages = new List<VintasoftImage>();
            var head = Encoding.ASCII.GetString(data, 0, Math.Min(data.Length, 1024));
            if (head.Contains("%PDF-"))
            {
                int count;
                using (var document = UglyToad.PdfPig.PdfDocument.Open(data))
                    count = document.NumberOfPages;
                for (var i = 0; i < count; i++)
                    pages.Add(new VintasoftImage(data, path, i));
            }
            else if (head.StartsWith("II*\0") || head.StartsWith("MM\0*"))
            {
                LoadTiff(data, pages);
            }
            else
            {
                using (var stream = new MemoryStream(data))
                using (var image = Image.FromStream(stream))
                {
                    var resolution = image.HorizontalResolution > 1
                        ? new Resolution(image.HorizontalResolution, image.VerticalResolution) : new Resolution(96, 96);
                    var decoder = image.RawFormat.Equals(ImageFormat.Png) ? "Png" : image.RawFormat.Equals(ImageFormat.Jpeg) ? "Jpeg"
                        : image.RawFormat.Equals(ImageFormat.Gif) ? "Gif" : image.RawFormat.Equals(ImageFormat.Bmp) ? "Bmp" : "Raster";
                    pages.Add(new VintasoftImage(To32(image), Image.GetPixelFormatSize(image.PixelFormat), resolution, decoder));
                }
            }
            if (pages.Count == 0)
                throw new InvalidDataException("The file contains no pages.");
            return pages;
        }

        /// <summary>
        /// Decodes a single raster image (PNG etc.) into a 32 bpp bitmap held in memory.
        /// </summary>
        internal static Bitmap ReadBitmap(byte[] data)
        {
            using (var stream = new MemoryStream(data))
            using (var image = Image.FromStream(stream))
                return To32(image);
        }

        /// <summary>
        /// Copies an image into a new 32 bpp ARGB bitmap with the same resolution.
        /// </summary>
        internal static Bitmap To32(Image image)
        {
            var bitmap = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb);
            using (var graphics = Graphics.FromImage(bitmap))
            {
                graphics.Clear(Color.White);
                graphics.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height));
            }
            return bitmap;
        }

        private static void LoadTiff(byte[] data, List<VintasoftImage> pages)
        {
            using (var tiff = Tiff.ClientOpen("in-memory", "r", new MemoryStream(data), new TiffStream()))
            {
                if (tiff == null)
                    throw new InvalidDataException("The TIFF file cannot be read.");
                do
                {
                    var width = tiff.GetField(TiffTag.IMAGEWIDTH)[0].ToInt();
                    var height = tiff.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                    var bits = tiff.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)[0].ToInt();
                    var samples = tiff.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)[0].ToInt();
                    var raster = new int[width * height];
                    if (!tiff.ReadRGBAImageOriented(width, height, raster, Orientation.TOPLEFT))
                        throw new InvalidDataException("A TIFF page cannot be decoded.");
                    // LibTiff gives ABGR words; a 32 bpp bitmap wants ARGB.
                    for (var i = 0; i < raster.Length; i++)
                    {
                        var p = raster[i];
                        raster[i] = (int)((p & 0xFF00FF00) | ((p & 0xFF) << 16) | ((p >> 16) & 0xFF));
                    }
                    var bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
                    var locked = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
                    for (var y = 0; y < height; y++)
                        Marshal.Copy(raster, y * width, locked.Scan0 + y * locked.Stride, width);
                    bitmap.UnlockBits(locked);
                    var xRes = tiff.GetField(TiffTag.XRESOLUTION);
                    var yRes = tiff.GetField(TiffTag.YRESOLUTION);
                    var unit = tiff.GetFieldDefaulted(TiffTag.RESOLUTIONUNIT)[0].ToInt();
                    var factor = unit == (int)ResUnit.CENTIMETER ? 2.54f : 1f;
                    var resolution = xRes == null || yRes == null ? new Resolution(96, 96)
                        : new Resolution(xRes[0].ToFloat() * factor, yRes[0].ToFloat() * factor);
                    pages.Add(new VintasoftImage(bitmap, bits * samples, resolution, "Tiff"));
                }
                while (tiff.ReadDirectory());
            }
        }
    }
}
