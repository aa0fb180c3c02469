using System.Collections.Generic;
using System.Drawing;
using System.IO;
using log4net;
using Telmevio.Common;

namespace Telmevio.Imaging
{
    /// <summary>
    /// Reads text from a region of a document and lists the pages whose text matches a rule.
    /// </summary>
    public interface ITextExtraction
    {
        /// <summary>
        /// The text in a region (300 dpi pixels, origin top left) of the first page of a file.
        /// </summary>
        string GetTextFromRegion(TelmevioFile file, Rectangle rect);

        /// <summary>
        /// The text in a region of the first page of a document in a stream.
        /// </summary>
        string GetTextFromRegion(Stream dataStream, Rectangle rect);

        /// <summary>
        /// The indexes of the pages whose text in the region of ocrSettings matches the rule.
        /// </summary>
        List<int> GetPagesMatchingText(TelmevioFile file, TelmevioOcr ocrSettings, string matchValue, MatchRule rule, string regex, out List<TelmevioOcr> matchingOcrs);

        /// <summary>
        /// The settings of the extraction.
        /// </summary>
        ITextExtractionSettings Settings { get; set; }
    }

    /// <summary>
    /// Settings of a text extraction.
    /// </summary>
    public interface ITextExtractionSettings
    {
        /// <summary>
        /// Key of the instance the settings belong to.
        /// </summary>
        string InstanceKey { get; set; }

        /// <summary>
        /// How the text is read.
        /// </summary>
        OcrMode OcrMode { get; }
    }

    /// <summary>
    /// Helpers shared by the text extractions: logging, rescaling regions and match rules.
    /// </summary>
    public abstract class TextExtraction
    {
        #region Protected Members

        /// <summary>
        /// Logger of the extraction class.
        /// </summary>
        protected readonly ILog Log;

        /// <summary>
        /// Creates the logger of the derived class.
        /// </summary>
        protected TextExtraction()
        {
            Log = LogManager.GetLogger(GetType());
        }

        /// <summary>
        /// Rescales a rectangle from one resolution to another, e.g. width 300 from 300 to 72 dpi gives 72.
        /// </summary>
        protected RectangleF ResizeRect(RectangleF rect, int sourceDpi, int targetDpi)
        {
            return new RectangleF(rect.X / sourceDpi * targetDpi, rect.Y / sourceDpi * targetDpi,
                rect.Width / sourceDpi * targetDpi, rect.Height / sourceDpi * targetDpi);
        }

        /// <summary>
        /// Tests a value read from a page against the match value, by the same rules as OCR.GetPagesMatchingOcr: None
        /// counts as NotEmpty; Empty, NotEmpty, then Exact and Contains on the trimmed value, after IgnoreWhitespaces
        /// and IgnoreCase. The regex filter (ApplyFilter) is applied by the caller before.
        /// </summary>
        protected bool ValidateRule(string value, string matchValue, MatchRule rule, string regex)
        {
            if (rule == MatchRule.None)
                rule = MatchRule.NotEmpty;

            if (rule.HasFlag(MatchRule.Empty) && string.IsNullOrWhiteSpace(value))
                return true;
            if (rule.HasFlag(MatchRule.NotEmpty) && !string.IsNullOrWhiteSpace(value))
                return true;

            if (rule.HasFlag(MatchRule.IgnoreWhitespaces))
            {
                value = value.TrimInline();
                matchValue = matchValue.TrimInline();
            }
            if (rule.HasFlag(MatchRule.IgnoreCase))
            {
                value = value.ToLowerInvariant();
                matchValue = matchValue.ToLowerInvariant();
            }
            value = value.Trim();

            return (rule.HasFlag(MatchRule.Exact) && value.Equals(matchValue))
                || (rule.HasFlag(MatchRule.Contains) && value.Contains(matchValue));
        }

        #endregion
    }
}
