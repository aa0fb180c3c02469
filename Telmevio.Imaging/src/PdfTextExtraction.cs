/*
 * Reads the text already embedded in PDF pages, not OCR, from a rectangle, using the Vintasoft PDF
 * library. The public GetTextFromRegion overloads open a document from a path or a stream, check
 * that it has pages, and pass the first page to the private page overload. That overload converts
 * the rectangle into page coordinates and asks the page's text region for the text inside it.
 * GetPagesMatchingText runs the same page overload on every page and keeps the pages whose text
 * meets the match rule.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Telmevio.Common;

using Vintasoft.Imaging;
using Vintasoft.Imaging.Pdf;
using Vintasoft.Imaging.Pdf.Tree;
using Vintasoft.Imaging.Utils;

namespace Telmevio.Imaging
{
    public class PdfTextExtraction : TextExtraction, ITextExtraction
    {
        /// <summary>
        /// Stays null until the Settings setter assigns it.
        /// </summary>
        private PdfTextExtractionSettings _settings;
        public class PdfTextExtractionSettings : ITextExtractionSettings
        {
            public string InstanceKey { get; set; }
            public OcrMode OcrMode => OcrMode.PdfTextExtraction;
        }

        public string GetTextFromRegion(TelmevioFile file, System.Drawing.Rectangle rect)
        {
            // A null file or a missing path returns an empty string without logging anything.
            if(file == null || !File.Exists(file.Path))
                return string.Empty;

            try
            {
                // Open PDF document and read first page
                using (PdfDocument doc = new PdfDocument(file.Path, FileMode.Open, FileAccess.Read, PdfFormat.Pdf_16))
                {
                    // This throw is caught below, so a document with no pages is logged and
                    // returns an empty string.
                    if(doc.Pages.Count == 0)
                        throw new Exception("Document does not contain pages.");

                    return GetTextFromRegion(doc.Pages[0], rect);
                };
            }
            catch(Exception ex)
            {
                Log.Error($"Cannot extract textual information from file. Reason: {ex.Message}", ex);
            }
            return string.Empty;
        }

        private string GetTextFromRegion(PdfPage page, System.Drawing.Rectangle rect)
        {
            try
            {
                // Get page resolution 
                float pageHorizontalResolution = page.DefaultResolution.Horizontal;
                float pageVerticalResolution = page.DefaultResolution.Vertical;

                // Adjust resolution
                if (pageHorizontalResolution < 1)
                    pageHorizontalResolution = 96;

                if (pageVerticalResolution < 1)
                    pageVerticalResolution = 96;

                // Only the horizontal resolution, truncated to an int, is passed to ResizeRect;
                // the vertical resolution is used only for the transform.
                var resizedRect = ResizeRect(new RectangleF(rect.Location, rect.Size), 300, (int)pageHorizontalResolution);

                var transform = page.GetTrasformFromPageSpaceToImageSpace(new Vintasoft.Imaging.Resolution(pageHorizontalResolution, pageVerticalResolution));
                // The page-to-image transform is inverted so that it maps the image-space
                // rectangle back into page coordinates, which is what GetSubregion expects.
                transform.Invert();

                var pageRegion = GraphicsUtils.TransformRect(resizedRect, PointFAffineTransform.FromMatrix(transform));

                // A page with no text region, or a subregion with no text, yields null here, and
                // that becomes an empty string.
                var text = page.TextRegion?.GetSubregion(pageRegion, Vintasoft.Imaging.Pdf.Content.TextExtraction.PdfTextSelectionMode.Region)?.TextContent;
                return text ?? string.Empty;

            }
            catch (Exception ex)
            {
                Log.Error($"Cannot extract textual information from file. Reason: {ex.Message}", ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Failures while reading the stream, including an empty document, are logged and give an
        /// empty string.
        /// </summary>
        public string GetTextFromRegion(Stream dataStream, System.Drawing.Rectangle rect)
        {
            try
            {
                // Open PDF document from the stream and read first page
                using (PdfDocument doc = new PdfDocument(dataStream))
                {
                    if(doc.Pages.Count == 0)
                        throw new Exception("Document does not contain pages.");

                    return GetTextFromRegion(doc.Pages[0], rect);
                };
            }
            catch(Exception ex)
            {
                Log.Error($"Cannot extract textual information from stream. Reason: {ex.Message}", ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns zero-based page indices, and matchingOcrs gets one entry per index in the same
        /// order. Unlike the region overloads, errors from opening the file are not caught here.
        /// </summary>
        public List<int> GetPagesMatchingText(TelmevioFile file, TelmevioOcr ocrSettings, string matchValue, MatchRule rule, string regex, out List<TelmevioOcr> matchingOcrs)
        {
            matchingOcrs = new List<TelmevioOcr>();

            List<int> matchingPages = new List<int>();

            using (PdfDocument doc = new PdfDocument(file.Path, FileMode.Open, FileAccess.Read, PdfFormat.Pdf_16))
            {

                Log.DebugFormat("OCR -> Pages: {0} Rule: {1}",doc.Pages.Count, rule);
                // Holds the last recorded value, so the ValueChanged rule compares each page
                // against the last page it kept.
                string lastValue = null;
                for (int pageIndex = 0; pageIndex < doc.Pages.Count; pageIndex++)
                {
                    string value = GetTextFromRegion(doc.Pages[pageIndex], ocrSettings.Region.GetBoundingBox());

                    // The regex filter runs before either rule, so both of them see the filtered
                    // text.
                    if (rule.HasFlag(MatchRule.ApplyFilter))
                    {
                        value = value.FilterByRegex(regex);
                        Log.DebugFormat("OCR -> Value after Regex: {0}",value);
                    }

                    if (rule.HasFlag(MatchRule.ValueChanged))
                    {
                        // For page texts "A", "A", "B", "", "B", pages 0 and 2 are kept. The blank
                        // page is skipped without resetting lastValue, so page 4 matches "B" and
                        // is not kept.
                        if (!string.IsNullOrWhiteSpace(value) && value != lastValue)
                        {
                            lastValue = value;
                            matchingPages.Add(pageIndex);
                            matchingOcrs.Add(new TelmevioOcr
                            {
                                Language = ocrSettings.Language,
                                Region = ocrSettings.Region,
                                Value = value
                            });
                        }
                    }
                    else
                    {
                        // In this branch matchValue, the rule and the regex are all decided by
                        // ValidateRule; in the ValueChanged branch matchValue is never read.
                        if (ValidateRule(value, matchValue, rule, regex))
                        {
                            matchingPages.Add(pageIndex);
                            matchingOcrs.Add(new TelmevioOcr
                            {
                                Language = ocrSettings.Language,
                                Region = ocrSettings.Region,
                                Value = value
                            });
                        }
                    }


                }
            }

            return matchingPages;
        }
        public ITextExtractionSettings Settings
        {
            get { return _settings; }
            set
            {
                // A null value also fails this check and throws ArgumentException.
                if (!(value is PdfTextExtractionSettings))
                    throw new ArgumentException("Settings must be of type PdfTextExtractionSettings.");
                _settings = (PdfTextExtractionSettings)value;
            }
        }
    }
}
