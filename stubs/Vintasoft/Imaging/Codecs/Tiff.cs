// Part of the stand-in for the Vintasoft Imaging SDK (not served): TIFF compressions and reading the pages of a
// TIFF file, through BitMiracle.LibTiff.NET.
using System;
using System.Collections.Generic;
using BitMiracle.LibTiff.Classic;

namespace Vintasoft.Imaging.Codecs.ImageFiles.Tiff
{
    /// <summary>
    /// Compression of TIFF image data.
    /// </summary>
    public enum TiffCompression
    {
        /// <summary>Uncompressed.</summary>
        None,
        /// <summary>CCITT group 4 fax (bitonal).</summary>
        Ccitt4,
        /// <summary>JPEG.</summary>
        Jpeg
    }

    /// <summary>
    /// A TIFF file opened for reading its pages.
    /// </summary>
    public class TiffFile : IDisposable
    {
        /// <summary>
        /// Opens a TIFF file and reads the compression of each page.
        /// </summary>
        public TiffFile(string fileName, bool readOnly)
        {
            var pages = new List<TiffPage>();
            using (var tiff = BitMiracle.LibTiff.Classic.Tiff.Open(fileName, "r"))
            {
                if (tiff == null)
                    throw new ArgumentException("Not a TIFF file: " + fileName);
                do
                {
                    var compression = (Compression)tiff.GetFieldDefaulted(TiffTag.COMPRESSION)[0].ToInt();
                    pages.Add(new TiffPage(compression == Compression.CCITTFAX4 ? TiffCompression.Ccitt4
                        : compression == Compression.JPEG || compression == Compression.OJPEG ? TiffCompression.Jpeg : TiffCompression.None));
                }
                while (tiff.ReadDirectory());
            }
            Pages = pages;
        }

        /// <summary>The pages of the file.</summary>
        public IList<TiffPage> Pages { get; }

        /// <summary>Closes the file.</summary>
        public void Dispose() { }
    }

    /// <summary>
    /// A page of a TIFF file.
    /// </summary>
    public class TiffPage
    {
        internal TiffPage(TiffCompression compression)
        {
            Compression = compression;
        }

        /// <summary>Compression of the page's image data.</summary>
        public TiffCompression Compression { get; }
    }
}
