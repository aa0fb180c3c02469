using Vintasoft.Imaging.Ocr;

namespace Telmevio.Imaging
{
    /// <summary>
    /// An OCR region of a page with its language and the text read from it.
    /// </summary>
    public class TelmevioOcr
    {
        /// <summary>Language of the text in the region.</summary>
        public OcrLanguage Language { get; set; }

        /// <summary>The region, in pixels of a 300 dpi page.</summary>
        public RecognitionRegion Region { get; set; }

        /// <summary>The text read from the region.</summary>
        public string Value { get; set; }
    }
}
