// Part of the stand-in for the Vintasoft Imaging SDK (not served): OCR of image regions, handed on to Debian's
// tesseract (tesseract-ocr with the deu and eng language data), one run per region on a cropped PNG.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using Vintasoft.Imaging.Ocr.Results;

namespace Vintasoft.Imaging.Ocr
{
    /// <summary>
    /// Languages of the recognition.
    /// </summary>
    public enum OcrLanguage
    {
        /// <summary>German (tesseract "deu").</summary>
        Deu
    }

    /// <summary>
    /// A rectangle of an image, in pixels.
    /// </summary>
    public class RegionOfInterest
    {
        /// <summary>Creates a region from a rectangle.</summary>
        public RegionOfInterest(Rectangle rectangle)
            : this(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height)
        {
        }

        /// <summary>Creates a region.</summary>
        public RegionOfInterest(int x, int y, int width, int height)
        {
            X = x;
            Y = y;
            Width = width;
            Height = height;
        }

        /// <summary>Left edge.</summary>
        public int X { get; }

        /// <summary>Top edge.</summary>
        public int Y { get; }

        /// <summary>Width.</summary>
        public int Width { get; }

        /// <summary>Height.</summary>
        public int Height { get; }

        internal Rectangle Rectangle => new Rectangle(X, Y, Width, Height);
    }

    /// <summary>
    /// A region to recognize, with its language.
    /// </summary>
    public class RecognitionRegion
    {
        /// <summary>Creates a recognition region.</summary>
        public RecognitionRegion(RegionOfInterest region, OcrLanguage language)
        {
            Region = region;
            Language = language;
        }

        /// <summary>The region.</summary>
        public RegionOfInterest Region { get; }

        /// <summary>The language of the text in the region.</summary>
        public OcrLanguage Language { get; }

        /// <summary>Returns the rectangle that bounds the region.</summary>
        public Rectangle GetBoundingBox() => Region.Rectangle;
    }

    /// <summary>
    /// Settings of an OCR engine.
    /// </summary>
    public class OcrEngineSettings
    {
        /// <summary>Creates settings for a language.</summary>
        public OcrEngineSettings(OcrLanguage language)
        {
            Language = language;
        }

        internal OcrLanguage Language { get; }
    }

    /// <summary>
    /// Base of OCR engines.
    /// </summary>
    public abstract class OcrEngine : IDisposable
    {
        /// <summary>Engine variables (name, value), passed to tesseract with -c.</summary>
        internal Dictionary<string, string> Variables { get; } = new Dictionary<string, string>();

        /// <summary>Releases the engine.</summary>
        public void Dispose() { }

        /// <summary>
        /// Recognizes the text in a rectangle of an image; returns null when there is none.
        /// </summary>
        internal OcrObject RecognizeArea(VintasoftImage image, Rectangle area, OcrLanguage language)
        {
            var bitmap = image.Bitmap;
            var crop = Rectangle.Intersect(area, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
            if (crop.Width <= 0 || crop.Height <= 0)
                return null;
            string file;
            using (var part = bitmap.Clone(crop, bitmap.PixelFormat))
                file = ExternalTool.WritePng(part, image.Resolution);
            try
            {
                var arguments = string.Format(CultureInfo.InvariantCulture, "\"{0}\" stdout -l {1} --psm 6 --dpi {2}",
                    file, language.ToString().ToLowerInvariant(), (int)image.Resolution.Horizontal);
                foreach (var variable in Variables)
                    arguments += " -c \"" + variable.Key + "=" + variable.Value.Replace("\"", "\\\"") + "\"";
                var lines = ExternalTool.Run("tesseract", arguments)
                    .Split(new[] { '\n', '\r', '\f' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(l => l.Trim()).Where(l => l.Length > 0);
                var text = string.Join("\n", lines);
                return text.Length == 0 ? null : new OcrObject(text, area);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }

    /// <summary>
    /// Runs an OCR engine over several regions of an image.
    /// </summary>
    public class OcrEngineManager
    {
        private readonly OcrEngine _engine;

        /// <summary>Creates a manager for an engine.</summary>
        public OcrEngineManager(OcrEngine engine)
        {
            _engine = engine;
        }

        /// <summary>
        /// Recognizes each region in its own language; the page holds one text object per region with text.
        /// </summary>
        public OcrPage Recognize(VintasoftImage image, OcrEngineSettings settings, List<RecognitionRegion> regions)
        {
            var objects = regions.Select(r => _engine.RecognizeArea(image, r.GetBoundingBox(), r.Language)).Where(o => o != null);
            return new OcrPage(objects.ToList());
        }
    }
}

namespace Vintasoft.Imaging.Ocr.Tesseract
{
    /// <summary>
    /// Settings of the tesseract engine.
    /// </summary>
    public class TesseractOcrSettings : OcrEngineSettings
    {
        /// <summary>Creates settings for a language.</summary>
        public TesseractOcrSettings(OcrLanguage language)
            : base(language)
        {
        }
    }

    /// <summary>
    /// The tesseract OCR engine.
    /// </summary>
    public class TesseractOcr : OcrEngine
    {
        private OcrLanguage _language;

        /// <summary>Sets the language.</summary>
        public void Init(OcrEngineSettings settings)
        {
            _language = settings.Language;
        }

        /// <summary>Region that <see cref="Recognize"/> reads (null: the whole image).</summary>
        public RegionOfInterest RecognitionRegion { get; set; }

        /// <summary>Sets a tesseract variable, e.g. tessedit_char_whitelist.</summary>
        public void SetVariable(string name, string value)
        {
            Variables[name] = value;
        }

        /// <summary>
        /// Recognizes the text in the recognition region of an image.
        /// </summary>
        public OcrPage Recognize(VintasoftImage image)
        {
            var area = RecognitionRegion?.Rectangle ?? new Rectangle(0, 0, image.Width, image.Height);
            var textObject = RecognizeArea(image, area, _language);
            return new OcrPage(textObject == null ? new List<OcrObject>() : new List<OcrObject> { textObject });
        }

        /// <summary>Ends the session.</summary>
        public void Shutdown() { }
    }
}

namespace Vintasoft.Imaging.Ocr.Results
{
    /// <summary>
    /// Kinds of recognized objects.
    /// </summary>
    public enum OcrObjectType
    {
        /// <summary>Text.</summary>
        Text
    }

    /// <summary>
    /// A recognized text with the rectangle it was read from.
    /// </summary>
    public class OcrObject
    {
        internal OcrObject(string text, Rectangle bounds)
        {
            Text = text;
            Bounds = bounds;
        }

        /// <summary>The text (lines separated by line feeds).</summary>
        public string Text { get; }

        internal Rectangle Bounds { get; }
    }

    /// <summary>
    /// The result of recognizing an image.
    /// </summary>
    public class OcrPage
    {
        private readonly List<OcrObject> _objects;

        internal OcrPage(List<OcrObject> objects)
        {
            _objects = objects;
        }

        /// <summary>Returns the recognized objects.</summary>
        public OcrObject[] GetObjects(OcrObjectType type) => _objects.ToArray();

        /// <summary>Returns the recognized objects that lie inside a rectangle.</summary>
        public OcrObject[] GetObjects(OcrObjectType type, Rectangle rectangle) => _objects.Where(o => rectangle.Contains(o.Bounds)).ToArray();
    }
}
