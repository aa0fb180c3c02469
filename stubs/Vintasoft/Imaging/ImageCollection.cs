// Part of the stand-in for the Vintasoft Imaging SDK (not served): a list of pages that files are loaded into and
// that encoders save.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Vintasoft.Imaging.Codecs.Decoders;
using Vintasoft.Imaging.Codecs.Encoders;

namespace Vintasoft.Imaging
{
    /// <summary>
    /// An ordered collection of images.
    /// </summary>
    public class ImageCollection : IEnumerable<VintasoftImage>, IDisposable
    {
        #region Private Variables

        private readonly List<VintasoftImage> _images = new List<VintasoftImage>();

        #endregion

        #region Properties

        /// <summary>Number of images.</summary>
        public int Count => _images.Count;

        /// <summary>The image at an index.</summary>
        public VintasoftImage this[int index] => _images[index];

        #endregion

        #region Public Functions

        /// <summary>
        /// Adds all pages of an image or PDF file; throws when the file cannot be decoded.
        /// </summary>
        public void Add(string file)
        {
            _images.AddRange(ImageLoader.Load(File.ReadAllBytes(file), Path.GetFullPath(file)));
        }

        /// <summary>
        /// Adds all pages of an image or PDF file read from a stream (from its start).
        /// </summary>
        public void Add(Stream stream)
        {
            if (stream.CanSeek)
                stream.Position = 0;
            using (var copy = new MemoryStream())
            {
                stream.CopyTo(copy);
                _images.AddRange(ImageLoader.Load(copy.ToArray(), null));
            }
        }

        /// <summary>
        /// Adds an image.
        /// </summary>
        public void Add(VintasoftImage image)
        {
            _images.Add(image);
        }

        /// <summary>
        /// Removes the image at an index without disposing it.
        /// </summary>
        public void RemoveAt(int index)
        {
            _images.RemoveAt(index);
        }

        /// <summary>
        /// Disposes all images and empties the collection.
        /// </summary>
        public void ClearAndDisposeItems()
        {
            foreach (var image in _images)
                image.Dispose();
            _images.Clear();
        }

        /// <summary>
        /// Sets the settings used to render the vector pages (PDF) of the collection.
        /// </summary>
        public void SetRenderingSettings(RenderingSettings settings)
        {
            foreach (var image in _images)
                image.RenderingSettings = settings;
        }

        /// <summary>
        /// Saves all images to a file with an encoder.
        /// </summary>
        public void SaveSync(string file, EncoderBase encoder)
        {
            using (var stream = new FileStream(file, FileMode.Create, FileAccess.Write))
                encoder.Save(_images, stream);
        }

        /// <summary>
        /// Saves all images to a stream with an encoder.
        /// </summary>
        public void SaveSync(Stream stream, EncoderBase encoder)
        {
            encoder.Save(_images, stream);
        }

        /// <summary>
        /// Saves all images to a file with the encoder its extension names.
        /// </summary>
        public void SaveSync(string file)
        {
            using (var encoder = AvailableEncoders.CreateEncoder(file))
                SaveSync(file, encoder);
        }

        /// <summary>Enumerates the images.</summary>
        public IEnumerator<VintasoftImage> GetEnumerator() => _images.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <summary>
        /// Empties the collection; the images stay undisposed.
        /// </summary>
        public void Dispose()
        {
            _images.Clear();
        }

        #endregion
    }
}
