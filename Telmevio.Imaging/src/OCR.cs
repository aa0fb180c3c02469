using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using System.Text;
using System.IO;
using System.Reflection;
using Vintasoft.Imaging.Pdf.Content.TextExtraction;
using Vintasoft.Imaging.Pdf.Tree.Fonts;
using Vintasoft.Imaging.Pdf.Tree;
using Vintasoft.Imaging;
using Vintasoft.Imaging.Pdf;
using Vintasoft.Imaging.Utils;
using Telmevio.Common;
using Vintasoft.Imaging.Ocr.Tesseract;
using Vintasoft.Imaging.Ocr;
using Vintasoft.Imaging.Ocr.Results;

namespace Telmevio.Imaging
{
    public class OCR
    {

        private static readonly log4net.ILog _Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        // Contains fontnames that are supported for document metadata extraction.
        private static readonly List<string> _supportedDocumentMetadataFonts = new List<string>();
        public static List<string> SupportedDocumentMetadataFonts
        {
            get
            {
                return _supportedDocumentMetadataFonts;
            }
        }

        static OCR()
        {
            if (string.IsNullOrWhiteSpace(ImagingGlobalSettings.ServerName))
            {
                ImagingGlobalSettings.RegisterImaging("Jane Example", "jane@company.example", "<IMAGING_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterPdfReader("<PDF_READER_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterPdfWriter("<PDF_WRITER_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterOcr("<OCR_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterDocCleanup("<DOC_CLEANUP_LICENSE_KEY>");
            }
            else
            {
                ImagingGlobalSettings.RegisterImaging("Example Company", "company.example", "<SERVER_IMAGING_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterPdfReader("<SERVER_PDF_READER_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterPdfWriter("<SERVER_PDF_WRITER_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterOcr("<SERVER_OCR_LICENSE_KEY>");
                ImagingGlobalSettings.RegisterDocCleanup("<SERVER_DOC_CLEANUP_LICENSE_KEY>");
            }
        }

        /// <summary>
        /// Extracts all pages with a newdocument MetaData command.
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static List<Int32> GetNewDocumentPagesFromIdxCommand(TelmevioFile file)
        {
            if (file == null)
            {
                return new List<Int32>();
            }

            return GetNewDocumentPagesFromIdxCommand(file.Path);
        }


        /// <summary>
        /// Extracts all pages with a newdocument MetaData command.
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static List<Int32> GetNewDocumentPagesFromIdxCommand(string file)
        {
            List<int> res = new List<int>();
            FileInfo fi = new FileInfo(file);
            if (!fi.Exists)
            {
                return res;
            }

            PdfDocument document = null;
            try
            {
                // The document is disposed on the success path and in the catch below.
                document = new PdfDocument(file);
                for (int i = 0; i < document.Pages.Count; i++)
                {
                    StringBuilder sb = new StringBuilder();

                    PdfPage page = document.Pages[i];
                    foreach (PdfTextRegionLine rl in page.TextRegion.Lines)
                    {
                        _Log.Debug(rl.TextContent);
                        foreach (PdfTextRegionSymbol rs in rl.Symbols)
                        {
                            var fontName = rs.TextSymbol.Font.FontName;
                            // Font names of the form "ABCDEF+Name" carry a six-character subset
                            // prefix; dropping everything up to the '+' lets "ABCDEF+Name" match
                            // the plain name in SupportedDocumentMetadataFonts. A name exactly 7
                            // characters long is kept unchanged.
                            if (fontName.Length > 7 && fontName[6] == '+') fontName = fontName.Substring(7);
                            // Only symbols set in a metadata font are collected, so ordinary
                            // visible text on the page never reaches the command parser.
                            if (SupportedDocumentMetadataFonts.Contains(fontName))
                                sb.Append(rs); // Only add symbol if valid telmevio font
                        }
                    }

                    // Commands are '&'-separated and only this page's symbols are in the builder,
                    // so "Field1:A&ND&Field2:B" yields the three parts "Field1:A", "ND" and
                    // "Field2:B", and the "ND" part marks page i.
                    string[] commands = sb.ToString().Split('&');
                    // The comparison trims and upper-cases each part, so " nd " also counts as a
                    // new-document command; empty parts from consecutive '&' just fail the test.
                    if (commands.Any(command => command.Trim().ToUpper() == "ND"))
                    { // found newdocument command
                        // Page indexes are zero-based.
                        if (!res.Contains(i)) res.Add(i);
                    }
                }

                document.ClearCache();
                document.Dispose();
            }
            catch { document?.Dispose(); return new List<Int32>(); }

            return res;
        }




        /// <summary>
        /// Extracts the tag-index-data from the first page.
        /// </summary>
        /// <param name="file">The pdf file.</param>
        /// <returns></returns>
        public static Dictionary<string, string> GetDocumentTagIndexData(TelmevioFile file)
        {
            if (file == null)
            {
                return new Dictionary<string, string>();
            }

            return GetDocumentTagIndexData(file.Path);
        }


        /// <summary>
        /// Extracts the tag-index-data from the first page.
        /// </summary>
        /// <param name="file">The pdf file path.</param>
        /// <returns></returns>
        public static Dictionary<string, string> GetDocumentTagIndexData(string file)
        {
            var rawdata = GetDocumentTagRawData(file);
            var result = GetDocumentTagIndexData(rawdata);

            return result;
        }


        /// <summary>
        /// Extracts the tag-index-data from the first page.
        /// </summary>
        /// <param name="rawdata">The raw tag data.</param>
        /// <returns></returns>
        public static Dictionary<string, string> GetDocumentTagIndexData(string[] rawdata)
        {
            var res = new Dictionary<string, string>();

            try
            {
                // A null input is routed into the catch below so it returns the same empty
                // dictionary as any other failure.
                if (rawdata == null) throw new Exception();
                string currentKey = string.Empty;
                for (int i = 0; i < rawdata.Length; i++)
                {
                    var rawdataitem = rawdata[i];
                    // Only items that begin with "field" (any case) or equal "ND" start a new key;
                    // every other item is treated as a continuation of the previous key's value.
                    if (rawdataitem.ToLower().StartsWith("field") || rawdataitem.Equals("ND", StringComparison.InvariantCultureIgnoreCase))
                    {
                        var rawparts = rawdataitem.Split(':');
                        if (rawparts.Length < 2) continue; // Malformed Data, continue.
                        // A first part of five characters or fewer is just "field" with no name
                        // after it. "ND" has only two characters, so it is always skipped here.
                        if (rawparts[0].Trim().Length < 6) continue; // The key is empty, continue.
                        // The key is everything after the five-character "field" prefix, e.g.
                        // "Field123:Abc" gives key "123". The first occurrence of a key wins and
                        // later duplicates are ignored.
                        if (!res.ContainsKey(rawparts[0].Trim().Substring(5)))
                        {
                            // currentKey is only updated for a key that is added, so continuation
                            // items after a duplicate key are appended to the earlier key, not
                            // dropped.
                            currentKey = rawparts[0].Trim().Substring(5);
                            var value = rawparts[1];
                            if (rawparts.Length > 2)
                            {
                                // value colon included, e.g "Field123:Value123:Value456"
                                value = string.Empty;
                                // Rejoining parts 1..n with ':' restores colons that were part of
                                // the value, e.g. "Field1:a:b" gives value "a:b". TrimEnd also
                                // removes colons at the end of the original value.
                                for (int j = 1; j < rawparts.Length; j++) value += rawparts[j] + ":";
                                value = value.TrimEnd(':');
                            }
                            res.Add(rawparts[0].Trim().Substring(5), value.Trim());
                        }
                    }
                    else
                    {
                        // Add linebreak ("&") to last added key.
                        if (!string.IsNullOrEmpty(currentKey) && res.ContainsKey(currentKey))
                        {
                            // The raw data was split on '&', so putting '&' back restores the
                            // original value, e.g. "Field1:x", "y" gives "x&y". The continuation
                            // item is not trimmed.
                            res[currentKey] += "&" + rawdataitem;
                        }
                    }

                }
            }
            catch
            {
                return new Dictionary<string, string>();
            }

            return res;
        }


        /// <summary>
        /// Extracts the tag-index-data from the first page.
        /// </summary>
        /// <param name="file">The pdf file path.</param>
        /// <returns></returns>
        public static string[] GetDocumentTagRawData(string file)
        {
            FileInfo fi = new FileInfo(file);
            // Null, not an empty array, means the file is missing or unreadable.
            // GetDocumentTagIndexData(string[]) turns that into an empty dictionary.
            if (!fi.Exists) return null;

            PdfDocument document = null;
            try
            {
                document = new PdfDocument(file);
                StringBuilder sb = new StringBuilder();
                // Symbols from all pages go into a single builder, despite the "first page"
                // summary, so a field can continue across page boundaries.
                for (int i = 0; i < document.Pages.Count; i++)
                {
                    PdfPage page = document.Pages[i];
                    foreach (PdfTextRegionLine rl in page.TextRegion.Lines)
                    {
                        foreach (PdfTextRegionSymbol rs in rl.Symbols)
                        {
                            var fontName = ExtractFontName(rs.TextSymbol.Font);
                            if (SupportedDocumentMetadataFonts.Contains(fontName))
                                sb.Append(rs); // Only add symbol if valid font.
                        }
                    }
                }

                document.ClearCache();
                document.Dispose();

                // RemoveEmptyEntries drops the empty parts made by leading, trailing or repeated
                // '&', so every item returned has text.
                return sb.ToString().Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries);
            }
            catch { document?.Dispose(); return null; }
        }


        /// <summary>
        /// Extract a list containing all used fonts in the pdf.
        /// </summary>
        /// <param name="file">The pdf file.</param>
        /// <returns></returns>
        public static List<string> GetFontsFromPdf(TelmevioFile file)
        {
            if (file == null)
            {
                return new List<string>();
            }

            return GetFontsFromPdf(file.Path);
        }


        /// <summary>
        /// Extract a list containing all used fonts in the pdf.
        /// </summary>
        /// <param name="file">The pdf file.</param>
        /// <returns></returns>
        public static List<string> GetFontsFromPdf(string file)
        {
            List<string> result = new List<string>();

            FileInfo fi = new FileInfo(file);
            if (!fi.Exists) return result;

            PdfDocument document = null;
            try
            {
                document = new PdfDocument(file);

                // Loop thorugh all fonts
                foreach (PdfFont pdfFont in document.GetFonts())
                {
                    var fontName = ExtractFontName(pdfFont);

                    // Names are compared after the subset prefix is stripped, so two subsets of
                    // the same font appear as a single entry.
                    if (!result.Contains(fontName)) result.Add(fontName);
                }

                return result;
            }
            catch { return result; }
            finally
            {
                // Cleanup failures are swallowed so they cannot replace the result already being
                // returned.
                try { if (document != null) { document.ClearCache(); document.Dispose(); } }
                catch { }
            }
        }


        /// <summary>
        /// Tries to extract the fontname from a embedded font.
        /// </summary>
        /// <param name="pdfFont"></param>
        /// <returns></returns>
        private static string ExtractFontName(PdfFont pdfFont)
        {
            var fontName = pdfFont.FontName;
            // Strips a six-character subset prefix like "ABCDEF+Name" to "Name". The check
            // requires at least 8 characters and a '+' at index 6.
            if (fontName.Length > 7 && fontName[6] == '+')
                return fontName.Substring(7);
            return fontName;
        }


        /// <summary>
        /// Detects the text(s) in the ocr region for the given TelmevioOcr.
        /// It returns a dictionary with ocr results mapped against their origin Ocr Value Key.
        /// </summary>
        /// <param name="file"></param>
        /// <param name="regions"></param>
        /// <returns></returns>
        public static Dictionary<string, TelmevioOcr> RecognizeRegions(TelmevioFile file, Dictionary<string, TelmevioOcr> regions)
        {
            // regions must not be null; Count is read before the file check.
            var results = new Dictionary<string, TelmevioOcr>(regions.Count);

            if (file == null || !File.Exists(file.Path))
            {
                return results;
            }

            // Initialize ImageCollection
            using (ImageCollection images = new ImageCollection())
            {
                images.Add(file.Path);

                // Results come from the first image only; further pages added from the file are
                // not recognized.
                results = RecognizeRegions(images, regions);

                // Dispose image collection and loaded images.
                images.ClearAndDisposeItems();
            }

            return results;
        }


        /// <summary>
        /// Recognizes text in a defined region of interest.
        /// </summary>
        /// <param name="file">Document.</param>
        /// <param name="region">Region in which the ocr will search.</param>
        /// <param name="characterWhiteList">Only return predefined character.</param>
        /// <param name="language">Language to use during ocr recognition.</param>
        /// <returns>Recognized text in region as string. Empty string, if nothing was recognized.</returns>
        public static string RecognizeRegion(string file, Rectangle region, string characterWhiteList = "",
            OcrLanguage language = OcrLanguage.Deu)
        {
            // default to scanning everything if no values given for region
            if (region == Rectangle.Empty)
            {
                using (var firstPage = new VintasoftImage(file))
                    region = new Rectangle(0, 0, firstPage.Width, firstPage.Height);
            }

            // resize is false here because the region was measured on the unresized page;
            // upscaling would move it out of place.
            return RecognizeRegion(new TelmevioFile(){ Path = file }, region, language, characterWhiteList, false);
        }

        /// <summary>
        /// Recognizes text in a defined region of interest.
        /// </summary>
        /// <param name="file">Document.</param>
        /// <param name="region">Region in which the ocr will search.</param>
        /// <param name="characterWhiteList">Only return predefined character.</param>
        /// <param name="language">Language to use during ocr recognition.</param>
        ///  <param name="resize">Determines if page will be upscaled based on resolution.</param>
        /// <returns>Recognized text in region as string. Empty string, if nothing was recognized.</returns>
        public static string RecognizeRegion(TelmevioFile file, Rectangle region, OcrLanguage language,
            string characterWhiteList = "", bool resize = true)
        {
            if (file == null || !File.Exists(file.Path))
            {
                return string.Empty;
            }

            // Any failure while loading is swallowed, and an empty collection below returns
            // string.Empty.
            ImageCollection images = new ImageCollection();
            try
            {
                images.Add(file.Path);
            }
            catch { }

            if (images.Count == 0)
            {
                return string.Empty;
            }

            // Try to increase resolution from 150 to 300.
            if (resize)
            {
                // Renders at 300 dpi at least; a page already above 300 dpi keeps its own
                // resolution so it is never scaled down. The region is not rescaled, so with
                // resize true it is interpreted in rendered pixels.
                float availableResolution = 300;
                if (images[0].Resolution.Horizontal > 300) availableResolution = images[0].Resolution.Horizontal;
                images.SetRenderingSettings(new Vintasoft.Imaging.Codecs.Decoders.RenderingSettings(availableResolution, availableResolution, InterpolationMode.HighQualityBicubic, SmoothingMode.None));
            }

            string res = string.Empty;

            try
            {
                using (TesseractOcr ocr = new TesseractOcr())
                {
                    // Initialize the OCR engine
                    OcrEngineSettings settings = new OcrEngineSettings(language);
                    ocr.Init(settings);

                    // Set RecognitionRegion
                    ocr.RecognitionRegion = new RegionOfInterest(region);

                    // Allow whitelistchars to be returned
                    if (!string.IsNullOrEmpty(characterWhiteList))
                        ocr.SetVariable("tessedit_char_whitelist", characterWhiteList);

                    // Recognize text on the image
                    OcrPage ocrPage = ocr.Recognize(images[0]);

                    // Get recognized text objects.
                    OcrObject[] ocrObjects = ocrPage.GetObjects(OcrObjectType.Text);
                    //Recognized text objects
                    if (ocrObjects.Length > 0)
                    {
                        // All text objects are concatenated without separators, unlike the
                        // VintasoftImage overload, which returns only the first.
                        res = ocrObjects.Aggregate(res, (current, pageObject) => current + pageObject.Text);
                    }

                    // Shutdown the OCR engine
                    ocr.Shutdown();

                }
            }
            finally
            {
                // Dispose loaded images.
                images.ClearAndDisposeItems();
            }

            return res;
        }

        /// <summary>
        /// Detects the text(s) in the ocr region for the given TelmevioOcr.
        /// It returns a dictionary with ocr results mapped against their origin Ocr Value Key.
        /// </summary>
        /// <param name="images"></param>
        /// <param name="regions"></param>
        /// <returns></returns>
        public static Dictionary<string, TelmevioOcr> RecognizeRegions(ImageCollection images, Dictionary<string, TelmevioOcr> regions)
        {
            // Rendering settings are changed on the caller's collection through ref, before any
            // region is built.
            if (!Converter.DisableRendering)
                Converter.SetRenderingSettings(ref images);

            var retVal = new Dictionary<string, TelmevioOcr>(regions.Count);
            // No regions, no results.
            if (regions.Count == 0)
                return retVal;

            var recognitionRegions = new List<RecognitionRegion>(regions.Count);
            foreach (var region in regions.Values)
            {
                // Each region becomes a bounding box with its own language. The engine itself is
                // configured with the language of the first region.
                recognitionRegions.Add(new RecognitionRegion(new RegionOfInterest(region.Region.GetBoundingBox()), region.Language));
            }

            using (TesseractOcr ocr = new TesseractOcr())
            {
                OcrEngineManager ocrManager = new OcrEngineManager(ocr);
                // Only the first image of the collection is recognized.
                var image = images[0];
                OcrPage ocrPage = ocrManager.Recognize(image,
                    new TesseractOcrSettings(regions.First().Value.Language),
                    recognitionRegions);

                // the reason why this is loop is copying is that I can't modifiy the values inside a forEach over the Keys
                var regionKeys = new List<string>(regions.Keys);
                // Keys are copied because the ref overload below assigns regions[key] while
                // looping; here the copy is only used for reading.
                foreach (var regionKey in regionKeys)
                {
                    var region = regions[regionKey];

                    // Objects are filtered by the same bounding box again, so text from
                    // overlapping regions can match more than one key. Only the first object's
                    // text is kept.
                    OcrObject[] ocrObjects = ocrPage.GetObjects(OcrObjectType.Text, region.Region.GetBoundingBox());
                    // Regions with no recognized text are left out of the result, not added with
                    // an empty value.
                    if (!(ocrObjects.Length > 0) || retVal.ContainsKey(regionKey))
                    {
                        continue;
                    }

                    retVal.Add(regionKey,
                        new TelmevioOcr
                        {
                            Language = region.Language,
                            Region = region.Region,
                            Value = ocrObjects[0].Text
                        });
                }

                // Shutdown the OCR engine.
                ocr.Shutdown();
            }

            return retVal;
        }


        /// <summary>
        /// Updates the ocr results with the ocr-data for the given TelmevioOcr.
        /// </summary>
        /// <param name="image"></param>
        /// <param name="regions"></param>
        public static void RecognizeRegions(VintasoftImage image, ref Dictionary<string, TelmevioOcr> regions)
        {
            if (!Converter.DisableRendering)
                Converter.SetRenderingSettings(ref image);

            // No regions, nothing to update.
            if (regions.Count == 0)
                return;

            var recognitionRegions = new List<RecognitionRegion>(regions.Count);
            foreach (var region in regions.Values)
            {
                recognitionRegions.Add(new RecognitionRegion(new RegionOfInterest(region.Region.GetBoundingBox()), region.Language));
            }

            using (TesseractOcr ocr = new TesseractOcr())
            {
                OcrEngineManager ocrManager = new OcrEngineManager(ocr);
                // Same recognition as the collection overload; results are written back into the
                // caller's dictionary.
                OcrPage ocrPage = ocrManager.Recognize(image,
                    new TesseractOcrSettings(regions.First().Value.Language),
                    recognitionRegions);

                // The key list is copied because the entries are replaced during the loop, and
                // changing a Dictionary while enumerating its Keys throws.
                var regionKeys = new List<string>(regions.Keys);
                foreach (var regionKey in regionKeys)
                {
                    var region = regions[regionKey];

                    OcrObject[] ocrObjects = ocrPage.GetObjects(OcrObjectType.Text, region.Region.GetBoundingBox());
                    // Regions with no text keep their previous entry and Value unchanged.
                    if (ocrObjects.Length > 0)
                    {
                        regions[regionKey] =
                            new TelmevioOcr()
                            {
                                Language = region.Language,
                                Region = region.Region,
                                Value = ocrObjects[0].Text
                            };
                    }
                }

                // Shutdown the OCR engine.
                ocr.Shutdown();
            }
        }


        /// <summary>
        /// Recognizes text in a defined region of interest.
        /// </summary>
        /// <param name="image">Image/Page.</param>
        /// <param name="characterWhiteList">Only return predefined character.</param>
        /// <param name="region">Region in which the ocr will search.</param>
        /// <returns>Recognized text in region as string. Empty string, if nothing was recognized.</returns>
        public static string RecognizeRegion(VintasoftImage image, RecognitionRegion region, string characterWhiteList = "")
        {
            // Required to use the correct dpi and region.
            if (!Converter.DisableRendering)
                Converter.SetRenderingSettings(ref image);
            
            string result = string.Empty;

            try
            {
                using (TesseractOcr ocr = new TesseractOcr())
                {
                    // Initialize the OCR engine
                    OcrEngineSettings settings = new OcrEngineSettings(region.Language);
                    ocr.Init(settings);

                    // Set RecognitionRegion
                    ocr.RecognitionRegion = region.Region;

                    // Allow whitelistchars to be returned
                    if (!string.IsNullOrEmpty(characterWhiteList)) ocr.SetVariable("tessedit_char_whitelist", characterWhiteList);

                    // Recognize text on the image                
                    OcrPage ocrPage = ocr.Recognize(image);
                    // Only the first text object is returned, so multi-block text in the region is
                    // cut short.
                    OcrObject[] ocrObjects = ocrPage.GetObjects(OcrObjectType.Text);
                    //Recognized text objects
                    if (ocrObjects.Length > 0) result = ocrObjects[0].Text;

                    // Shutdown the OCR engine
                    ocr.Shutdown();
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and thrown on, so a failure is not taken for "nothing
                // recognized", which the Empty rule would match.
                _Log.Error("Cannot RecognizeRegion: "  + ex.Message, ex);
                throw;
            }

            return result;
        }


        /// <summary>
        /// Match pages based on presence of a specified text in a defined section of pages.
        /// </summary>
        /// <param name="file">Document.</param>
        /// <param name="ocrSettings">Region in which the ocr will search and language of document.</param>
        /// <param name="matchValue">Text which Ocr text will be compared to.</param> 
        /// <param name="rule">Operation which will be used to compare Ocr text to match value.</param> 
        /// <returns>List of page indeces. Empty list, if no page matched.</returns>
        public static List<int> GetPagesMatchingOcr(TelmevioFile file, TelmevioOcr ocrSettings,
            string matchValue, MatchRule rule,string regex, string characterWhiteList)
        {
            return GetPagesMatchingOcr(file, ocrSettings, matchValue, rule, regex, characterWhiteList, false);
        }

        /// <summary>
        /// Match pages based on presence of a specified text in a defined section of pages.
        /// </summary>
        /// <param name="file">Document.</param>
        /// <param name="ocrSettings">Region in which the ocr will search and language of document.</param>
        /// <param name="matchValue">Text which Ocr text will be compared to.</param>
        /// <param name="rule">Operation which will be used to compare Ocr text to match value.</param>
        /// <returns>List of page indeces. Empty list, if no page matched.</returns>
        public static List<int> GetPagesMatchingOcr(TelmevioFile file, TelmevioOcr ocrSettings,
            string matchValue, MatchRule rule, string regex, string characterWhiteList, bool onChangeValue)
        {
            
            var matchOcr = new List<TelmevioOcr>();
            // The list created here is replaced by the out parameter and never used.
            return GetPagesMatchingOcr(file, ocrSettings, matchValue, rule, regex, characterWhiteList, onChangeValue, out matchOcr);
        }



        /// <summary>
        /// Match pages based on presence of a specified text in a defined section of pages.
        /// </summary>
        /// <param name="file">Document.</param>
        /// <param name="ocrSettings">Region in which the ocr will search and language of document.</param>
        /// <param name="matchValue">Text which Ocr text will be compared to.</param> 
        /// <param name="rule">Operation which will be used to compare Ocr text to match value.</param> 
        /// <param name="matchingOcrs">Out paraemeter, contains list of matching region od interest.</param> 
        /// <returns>List of page indeces. Empty list, if no page matched.</returns>
        public static List<int> GetPagesMatchingOcr(TelmevioFile file, TelmevioOcr ocrSettings, 
            string matchValue, MatchRule rule, string regex, string characterWhiteList, bool onChangeValue, out List<TelmevioOcr> matchingOcrs)
        {
            // out params in anonymous functions are not allowed
            matchingOcrs = new List<TelmevioOcr>();
            
            List<Int32> res = new List<Int32>();
            // Image is not available as file
            if (file == null || !File.Exists(file.Path))
            {
                return res;
            }


            ImageCollection images = new ImageCollection();
            try
            {
                try
                {
                    images.Add(file.Path);
                }
                catch (Exception ex)
                {
                    OCR._Log.ErrorFormat("Cannot convert file into ImageCollection. Message: {0}", ex.Message);
                    return res;
                }


                // SDK requires 300 dpi for ocr
                if (!Converter.DisableRendering)
                    Converter.SetRenderingSettings(ref images);

                // MatchRule.None is treated as NotEmpty, so a page with any text matches.
                if (rule == MatchRule.None)
                    rule = MatchRule.NotEmpty;


                _Log.DebugFormat("OCR -> Pages: {0} Rule: {1}", images.Count, rule);

                string lastValue = null;

                for (int i = 0; i < images.Count; i++)
                {
                    // Invalid images are skipped without a result, so indexes in res can have gaps
                    // and still refer to positions in the collection.
                    if (!Converter.IsImageValid(images[i]))
                        continue;

                    // The region is stored at 300 dpi and is rescaled to each page's resolution,
                    // since pages can differ.
                    string ocrValue = RecognizeRegion(images[i], RecalcRegion(ocrSettings.Region, images[i]), characterWhiteList);
                    
                    _Log.DebugFormat("OCR -> Value: {0}", ocrValue);
                    
                    // use regex to further limit detected output for each page
                    // e.g. for barcodes, you can use this to filter out only digits from the detected output
                    if (rule.HasFlag(MatchRule.ApplyFilter))
                    {
                        ocrValue = ocrValue.FilterByRegex(regex);
                        _Log.DebugFormat("OCR -> Value after Regex: {0}", ocrValue);
                    }

                    // If MatchRule.ValueChanged is chosen, only match if the ocr-value changed between pages.
                    if (rule.HasFlag(MatchRule.ValueChanged))
                    {
                        // ValueChanged overrides all other flags. It matches the first non-blank
                        // value, then every page whose value differs from the last match; blank
                        // pages neither match nor reset lastValue. The comparison is exact and
                        // case-sensitive.
                        if (!string.IsNullOrWhiteSpace(ocrValue) && !ocrValue.Equals(lastValue))
                        {
                            lastValue = ocrValue;
                            res.Add(i);

                            var newOcrSettings = new TelmevioOcr()
                            {
                                Language = ocrSettings.Language,
                                Region = ocrSettings.Region,
                                Value = ocrValue
                            };
                            matchingOcrs.Add(newOcrSettings);
                        }
                    }
                    else
                    {
                        _Log.DebugFormat("OCR -> MatchRule.Empty: {0}", string.IsNullOrWhiteSpace(ocrValue));
                        // Rules are tried in order Empty, NotEmpty, then text comparison, and each
                        // page is added at most once.
                        if (rule.HasFlag(MatchRule.Empty) && string.IsNullOrWhiteSpace(ocrValue)) 
                        {
                            res.Add(i);
                            var newOcrSettings = new TelmevioOcr()
                            {
                                Language = ocrSettings.Language,
                                Region = ocrSettings.Region,
                                Value = ocrValue
                            };
                            matchingOcrs.Add(newOcrSettings);
                        }
                        else
                        {
                            _Log.DebugFormat("OCR -> MatchRule.NotEmpty: {0}", !string.IsNullOrWhiteSpace(ocrValue));
                            if (rule.HasFlag(MatchRule.NotEmpty) && !string.IsNullOrWhiteSpace(ocrValue))
                            {
                                res.Add(i);
                                var newOcrSettings = new TelmevioOcr()
                                {
                                    Language = ocrSettings.Language,
                                    Region = ocrSettings.Region,
                                    Value = ocrValue
                                };
                                matchingOcrs.Add(newOcrSettings);
                            }
                            else
                            {
                                _Log.DebugFormat("OCR -> MatchRule.IgnoreWhitespaces");
                                if (rule.HasFlag(MatchRule.IgnoreWhitespaces))
                                {
                                    // matchValue is changed in place, so the normalized text
                                    // carries on to later pages; with both flags set, normalizing
                                    // again has no effect.
                                    ocrValue = ocrValue.TrimInline();
                                    matchValue = matchValue.TrimInline();

                                    _Log.DebugFormat("OCR -> Value: #{0}# MatchValue: #{1}#", ocrValue, matchValue);
                                }

                                _Log.DebugFormat("OCR -> MatchRule.IgnoreCase");
                                if (rule.HasFlag(MatchRule.IgnoreCase))
                                {
                                    ocrValue = ocrValue.ToLowerInvariant();
                                    matchValue = matchValue.ToLowerInvariant();

                                    _Log.DebugFormat("OCR -> Value: #{0}# MatchValue: #{1}#", ocrValue, matchValue);
                                }

                                // always trim the output value
                                // will result (probably) in a reformatting of the displayed output/ deleting of leading and trailing whitespace
                                ocrValue = ocrValue.Trim();

                                _Log.DebugFormat("OCR -> MatchRule.Exact: {0}", ocrValue.Equals(matchValue));
                                // Exact is tested before Contains, so a page that matches both is
                                // added once. Contains with an empty matchValue matches every page
                                // that reaches this branch.
                                if (rule.HasFlag(MatchRule.Exact) && ocrValue.Equals(matchValue))
                                {
                                    res.Add(i);
                                    var newOcrSettings = new TelmevioOcr()
                                    {
                                        Language = ocrSettings.Language,
                                        Region = ocrSettings.Region,
                                        Value = ocrValue
                                    };
                                    matchingOcrs.Add(newOcrSettings);
                                }
                                else
                                {
                                    _Log.DebugFormat("OCR -> MatchRule.Contains: {0}", ocrValue.Contains(matchValue));
                                    if (rule.HasFlag(MatchRule.Contains) && ocrValue.Contains(matchValue))
                                    {
                                        res.Add(i);
                                        var newOcrSettings = new TelmevioOcr()
                                        {
                                            Language = ocrSettings.Language,
                                            Region = ocrSettings.Region,
                                            Value = ocrValue
                                        };
                                        matchingOcrs.Add(newOcrSettings);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Dispose loaded images.
                if (images != null)
                    images.ClearAndDisposeItems();
            }
            return res;

        }



        /// <summary>
        /// Returns a concatenated string of all textual information within the given region
        /// This will most likely yield best results when used on pdf-documents with text-layers and not on images.
        /// Introduced for usage in Barcode TelmevioObjects to extract text-data from the document.
        /// </summary>
        /// <param name="file"></param>
        /// <param name="region"></param>
        /// <returns></returns>
        public static string ExtractText(TelmevioFile file, Rectangle region)
        {
            if (file == null || !File.Exists(file.Path))
            {
                return string.Empty;
            }

            try
            {
                // Only the first page is read; its text layer, not OCR, supplies the result.
                using (PdfDocument pdfDoc = new PdfDocument(file.Path, FileMode.Open, FileAccess.Read, PdfFormat.Pdf_16))
                {
                    if (pdfDoc.Pages.Count == 0)
                        throw new Exception("Document does not contain pages.");

                    var page = pdfDoc.Pages[0];
                    // The region is given at 300 dpi and is converted to the page's default
                    // resolution, e.g. x 600 at 300 dpi becomes 144 at 72 dpi.
                    var resizedRegion = ResizeRect(
                        new RectangleF { Location = region.Location, Size = region.Size },
                        300,
                        (int)page.DefaultResolution.Horizontal);
                    // The region is carried from image space (origin top left) into page space
                    // (origin bottom left), where the text region is addressed.
                    var transform = page.GetTrasformFromPageSpaceToImageSpace(page.DefaultResolution);
                    transform.Invert();
                    var pageRegion = GraphicsUtils.TransformRect(resizedRegion, PointFAffineTransform.FromMatrix(transform));

                    // Missing text regions yield an empty string and do not throw.
                    var text = page.TextRegion?.GetSubregion(pageRegion, PdfTextSelectionMode.Glyph)?.TextContent ?? string.Empty;

                    return text;
                }
            }
            catch (Exception ex)
            {
                _Log.Error("Cannot extract textual information from file. Reason: " + ex.Message, ex);
            }

            return string.Empty;
        }

        
        /// <summary>
        /// Recalculates and rescales the given region, based on image resolution.
        /// </summary>
        /// <param name="region"></param>
        /// <param name="image"></param>
        /// <returns></returns>
        private static RecognitionRegion RecalcRegion(RecognitionRegion region, VintasoftImage image)
        {
            // Use same resolution settings as imageviewer / RenderingSettings.cs
            float xRes = image.Resolution.Horizontal;
            float yRes = image.Resolution.Vertical;

            // Store origin of ocr.
            int x = Convert.ToInt32(((region.Region.X / 300.0) * xRes));
            int y = Convert.ToInt32(((region.Region.Y / 300.0) * yRes));
            int width = Convert.ToInt32(((region.Region.Width / 300.0) * xRes));
            int height = Convert.ToInt32(((region.Region.Height / 300.0) * yRes));

            return new RecognitionRegion(new RegionOfInterest(x, y, width, height), region.Language);
        }



        /// <summary>
        /// Float division keeps fractions; sourceDpi must be non-zero. For example, width 300 from
        /// 300 to 72 dpi gives 72.
        /// </summary>
        private static RectangleF ResizeRect(RectangleF rect, int sourceDpi, int targetDpi) {
        return new RectangleF(rect.X/ sourceDpi * targetDpi, rect.Y / sourceDpi * targetDpi,
                    rect.Width / sourceDpi * targetDpi, rect.Height / sourceDpi * targetDpi);
        }
    }
}
