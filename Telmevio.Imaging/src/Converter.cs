using Telmevio.Common;
using log4net;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using Vintasoft.Imaging;
using Vintasoft.Imaging.Codecs;
using Vintasoft.Imaging.Codecs.Decoders;
using Vintasoft.Imaging.Codecs.Encoders;
using Vintasoft.Imaging.Codecs.ImageFiles.Tiff;
using Vintasoft.Imaging.ImageProcessing.Document;
using Vintasoft.Imaging.ImageProcessing.Info;
using Vintasoft.Imaging.Pdf;
using Vintasoft.Imaging.Pdf.Security;
using Vintasoft.Imaging.Pdf.Tree;
using Vintasoft.Imaging.Utils;
using Vintasoft.Imaging.Utils.ImageCollections;

namespace Telmevio.Imaging
{
    public class Converter
    {
        #region Private Variables

        private static readonly ILog _Log;

        /// <summary>
        /// Defines the compression used for the internal handling of images.
        /// </summary>
        private static TiffCompression _internalImageCompression = TiffCompression.Ccitt4;

        private static PdfImageCompression _pdfImageCompression = PdfImageCompression.Jpeg;

        #endregion

        #region Constructor
        
        static Converter()
        {
            _Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

            // Check if we are using the Demo-Version.
            if (String.IsNullOrWhiteSpace(ImagingGlobalSettings.ServerName))
            {
                ImagingGlobalSettings.RegisterImaging("John Sample", "john.sample@vendor.example", "<IMAGING_DEV_SERIAL>");
                ImagingGlobalSettings.RegisterPdfReader("<PDF_READER_DEV_SERIAL>");
                ImagingGlobalSettings.RegisterPdfWriter("<PDF_WRITER_DEV_SERIAL>");
                ImagingGlobalSettings.RegisterOcr("<OCR_DEV_SERIAL>");
                ImagingGlobalSettings.RegisterDocCleanup("<DOC_CLEANUP_DEV_SERIAL>");
            }
            else
            {
                ImagingGlobalSettings.RegisterImaging("Sample Company GmbH", "samplecompany.example", "<IMAGING_OEM_SERIAL>");
                ImagingGlobalSettings.RegisterPdfReader("<PDF_READER_OEM_SERIAL>");
                ImagingGlobalSettings.RegisterPdfWriter("<PDF_WRITER_OEM_SERIAL>");
                ImagingGlobalSettings.RegisterOcr("<OCR_OEM_SERIAL>");
                ImagingGlobalSettings.RegisterDocCleanup("<DOC_CLEANUP_OEM_SERIAL>");
            }
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Enables or disables creation of debug info files.
        /// </summary>
        public static bool EnabledDebugging
        {
            get { return ImagingEnvironment.IsDebuggingEnabled; }
            set
            {
                if (value)
                    ImagingEnvironment.EnableDebugging(Path.Combine( FileSystem.GetAppDataDirectory(), "VintasoftDebugLog.txt" ));
                else
                    ImagingEnvironment.DisableDebugging();
            }
        }

        public static TiffCompression InternalImageCompression
        {
            get
            {
                // None is never handed out. A stored None is replaced by Ccitt4 the next time the
                // value is read.
                if (_internalImageCompression == TiffCompression.None)
                    _internalImageCompression = TiffCompression.Ccitt4;

                return _internalImageCompression;
            }
            set { _internalImageCompression = value; }
        }

        public static PdfImageCompression PdfImageCompression
        {
            get
            {
                // None is treated as not set and is replaced by Jpeg the next time the value is
                // read.
                if (_pdfImageCompression == PdfImageCompression.None)
                    _pdfImageCompression = PdfImageCompression.Jpeg;

                return _pdfImageCompression;
            }
            set { _pdfImageCompression = value; }
        }

        /// <summary>
        /// Disables the rendering for the next operation.
        /// </summary>
        public static bool DisableRendering { get; set; }

        /// <summary>
        /// Checks if all pages in all given files are convertible.
        /// </summary>
        /// <param name="files"></param>
        /// <returns></returns>
        public static bool VerifyImageFormat(List<TelmevioFile> files)
        {
            // Set return flag.
            var retVal = true;

            // Create image collection from the pages.
            var convertibleCheckList = new ImageCollection();

            // Iterate through all TelmevioFiles.
            foreach (var telmevioFile in files)
            {
                // Try to add all pages into convertibleCheckList.
                try
                {
                    // One or more pages are not convertible.
                    convertibleCheckList.Add(telmevioFile.Path);
                    // Success only means the file could be added to a collection. Every verified
                    // file is loaded into the same collection and disposed at the end.
                    telmevioFile.Convertible = true;
                    _Log.DebugFormat("File {0} is convertible. ", telmevioFile.Path);
                }
                catch (Exception e)
                {
                    _Log.Debug("File " + telmevioFile.Path + " is not convertible.", e);
                    telmevioFile.Convertible = false;
                    // A failing file does not stop the loop, so every file gets its Convertible
                    // flag set before the combined result is returned.
                    retVal = false;
                }
            }

            // Dispose all images.
            convertibleCheckList.ClearAndDisposeItems();

            // Return flag.
            return retVal;
        }

        /// <summary>
        /// Checks if all pages in a given file object are convertible.
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static bool VerifyImageFormat(TelmevioFile file)
        {
            // Check if passed file in file object is valid.
            if (file == null) return false;
            // Returns false without touching Convertible when the path is missing.
            if (!File.Exists(file.Path)) return false;

            // Set return flag.
            var retVal = true;

            // Create image collection from the pages.
            var convertibleCheckList = new ImageCollection();

            // Try to load all pages into image collection.
            try
            {
                // One or more pages are not convertible.
                convertibleCheckList.Add(file.Path);
                file.Convertible = true;
                _Log.DebugFormat("File {0} is convertible. ", file.Path);
            }
            catch (Exception e)
            {
                _Log.Debug("File " + file.Path + " is not convertible.", e);
                file.Convertible = false;
                retVal = false;
            }
            finally
            {
                // Dispose all images.
                convertibleCheckList.ClearAndDisposeItems();
            }

            // Return flag.
            return retVal;
        }

        /// <summary>
        /// Checks it the given image is valid for the further operations.
        /// </summary>
        /// <param name="image"></param>
        /// <returns></returns>
        public static bool IsImageValid(VintasoftImage image)
        {
            if (image == null)
                return false;

            // Zero-sized pages are skipped by the converters, so they are dropped silently rather
            // than failing a save.
            if (image.Width == 0 || image.Height == 0)
            {
                _Log.WarnFormat("Image or page is not valid because its width or height is zero (0)");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Converts the given pages from TelmevioFile objects into a pdf-document
        /// </summary>
        /// <param name="files"></param>
        /// <param name="outputFileName"></param>
        /// <param name="pdfACompatible"></param>
        public static void ConvertToPdf(List<TelmevioFile> files, string outputFileName, bool pdfACompatible)
        {
            // Create image collection from the pages.
            var pagesForPdf = new ImageCollection();

            try
            {
                // Iterate through all images.
                foreach (var file in files)
                {
                    // Verify if page is valid.
                    if(file.Convertible) 
                        pagesForPdf.Add(file.Path);
                }

                // Check if images are valid for the further operations.
                if (pagesForPdf.Count == 0)
                {
                    _Log.Debug("pagesForPdf.Count is zero. Nothing to convert.");
                    return;
                }

                // Set render settings.
                SetRenderingSettings(ref pagesForPdf);

                // Set image compression.
                PdfImageCompression pdfCompressionMethode;

                // CCITT G4 only fits bitonal data, so it is chosen only when every page is bitonal;
                // a single colour or grey page makes all pages use the PdfImageCompression setting.
                if (pagesForPdf.All(page => page.BitsPerPixel == 1))
                {
                    pdfCompressionMethode = PdfImageCompression.CcittFaxG42D;
                }
                else
                {
                    pdfCompressionMethode = PdfImageCompression;
                }

                using (var encoder = new PdfEncoder(true, pdfCompressionMethode))
                {
                    // Set indication if "source PDF will be converted to PDF/A-1b format".
                    encoder.Settings.PdfACompatible = pdfACompatible;

                    using (ImageCollection pdfCompatiblePages = new ImageCollection())
                    {
                        foreach (VintasoftImage page in pagesForPdf)
                        {
                            try
                            {
                                if (IsImageValid(page))
                                {
                                    pdfCompatiblePages.Add(page);
                                }
                            }
                            catch
                            {
                                throw new InvalidCastException("Imageformat can not be converted to PDF");
                            }
                        }

                        // Save image collection to specified filename.
                        pdfCompatiblePages.SaveSync(outputFileName, encoder);

                        // Dispose the image collection.
                        pdfCompatiblePages.ClearAndDisposeItems();
                    }
                }
            }
            finally
            {
                // Dispose the image collection.
                pagesForPdf.ClearAndDisposeItems();
            }
        }

        /// <summary>
        /// Converts the given pages from TelmevioFile objects into a pdf-document and takes care about if some Files are not convertible
        /// </summary>
        /// <param name="files"></param>
        /// <param name="outputFileName"></param>
        /// <param name="pdfACompatible"></param>
        /// <param name="unconvertibleOption"></param>
        /// <param name="filePattern"></param>
        /// <param name="unconvertibleDestination"></param>
        public static void ConvertToPdf(List<TelmevioFile> files, string outputFileName, bool pdfACompatible, UnconvertibleOption unconvertibleOption, string filePattern,string unconvertibleDestination = "")
        {
            // VerifyImageFormat updates each file's Convertible flag. The conversion below only
            // adds files marked convertible.
            var isAllFileConvertible = VerifyImageFormat(files);
            var convertAllFiles = true;

            if (!isAllFileConvertible)
            {
                switch (unconvertibleOption)
                {
                    case UnconvertibleOption.IgnoreAll:
                        return;
                    // StoreAll copies the files to the unconvertible destination and writes no
                    // PDF. Ignore and Store still convert the files that were marked convertible.
                    case UnconvertibleOption.StoreAll:
                        FileSystem.CopyTelmevioFiles(files, unconvertibleDestination, TelmevioFileCopyOption.Unconvertible, filePattern);
                        convertAllFiles = false;
                        break;
                    case UnconvertibleOption.Ignore:
                        convertAllFiles = true;
                        break;
                    case UnconvertibleOption.Store:
                        FileSystem.CopyTelmevioFiles(files, unconvertibleDestination, TelmevioFileCopyOption.Unconvertible | TelmevioFileCopyOption.NotSelected, filePattern);
                        convertAllFiles = true;
                        break;
                }
            }

            if (convertAllFiles)
                ConvertToPdf(files, outputFileName, pdfACompatible);
        }

        /// <summary>
        /// Converts the given importing file into a pdf-document.
        /// </summary>
        /// <param name="file">The file object which holds the source file path.</param>
        /// <param name="outputFileName">The file path of the output PDF file.</param>
        /// <param name="pdfACompatible"></param>
        /// <param name="pageFillRate"> </param>
        public static void ConvertToPdf( TelmevioFile file, string outputFileName, bool pdfACompatible, float pageFillRate = 0)
        {
            ConvertToPdf( file.Path, outputFileName, pdfACompatible, pageFillRate );
        }

        /// <summary>
        /// Converts the given importing file into a pdf-document.
        /// </summary>
        /// <param name="file">The file object which holds the source file path.</param>
        /// <param name="outputFileName">The file path of the output PDF file.</param>
        /// <param name="pdfACompatible"></param>
        /// <param name="pageFillRate"> </param>
        public static void ConvertToPdf(string file, string outputFileName, bool pdfACompatible, float pageFillRate = 0)
        {
            // Create image collection from the pages.
            using (var pages = new ImageCollection())
            {
                try
                {
                    // Try to add the page to process.
                    try
                    {
                        pages.Add(file);
                    }
                    catch (Exception e)
                    {
                        _Log.Debug("Cannot convert file " + file + " to PDF-Document. " + e.Message, e);
                        return;
                    }

                    // Get pages to exclude.
                    var pagesToExcludeIndex = new List<int>(pages.Count);

                    if (pageFillRate > 0)
                    {
                        for (var i = 0; i < pages.Count; i++)
                        {
                            if (CheckIfPageIsEmpty(pages[i], pageFillRate, i))
                                pagesToExcludeIndex.Add(i);
                        }
                    }

                    // This also throws when the source has no pages and no blank check ran,
                    // because both counts are then zero.
                    if (pagesToExcludeIndex.Count == pages.Count)
                    {
                        _Log.Debug("The document only contains empty pages.");
                        throw new InvalidDataException("Document does not contain pages.");
                    }


                    // Set image compression.
                    PdfImageCompression pdfCompressionMode;

                    // The first page picks the starting compression. The ImageSaving handler then
                    // sets the compression again for each page as it is saved.
                    if (pages[0].BitsPerPixel == 1)
                    {
                        pdfCompressionMode = PdfImageCompression.CcittFaxG42D;
                    }
                    else
                    {
                        pdfCompressionMode = AutoDetectPdfCompression(pages[0]);
                    }

                    using (var encoder = new PdfEncoder(true, pdfCompressionMode))
                    {
                        // Register pdf encoder events.                        
                        encoder.ImageSaving += PdfEncoder_ImageSaving;

                        // Set indication if "source PDF will be converted to PDF/A-1b format".
                        encoder.Settings.PdfACompatible = pdfACompatible;

                        using (ImageCollection pdfCompatiblePages = new ImageCollection())
                        {
                            for (var i = 0; i < pages.Count; i++)
                            {
                                VintasoftImage page = pages[i];

                                if ( pagesToExcludeIndex.Contains(i))
                                {
                                    // this page was excluded
                                }
                                else
                                {
                                    try
                                    {
                                        pdfCompatiblePages.Add(page);
                                    }
                                    catch
                                    {
                                        throw new InvalidCastException("Imageformat can not be converted to PDF");
                                    }
                                }
                            }

                            // Save image collection to specified filename.
                            if (pdfCompatiblePages.Count > 0)
                                pdfCompatiblePages.SaveSync(outputFileName, encoder);
                            else
                                throw new InvalidDataException("Document does not contain pages.");

                            // Dispose the image collection.
                            pdfCompatiblePages.ClearAndDisposeItems();
                        }

                        // Unregister pdf encoder events.                        
                        encoder.ImageSaving -= PdfEncoder_ImageSaving;

                    }
                }
                finally
                {
                    // Dispose the image collection.
                    pages.ClearAndDisposeItems();
                }
            }
        }

        /// <summary>
        /// Called once per saved image, so each page gets its own compression and not the one
        /// chosen for the first page.
        /// </summary>
        private static void PdfEncoder_ImageSaving(object sender, ImageSavingEventArgs e)
        {
            PdfEncoder encoder = (PdfEncoder)sender;

            // Autodetect the compression of the image that is saved.
            encoder.Settings.Compression = AutoDetectPdfCompression(e.Image);
        }

        /// <summary>
        /// Converts the given file to a Tiff-Document.
        /// </summary>
        /// <param name="file">The path of the file that should be converted.</param>
        /// <param name="outputFileName">The name of the output file.</param>
        /// <param name="pageFillRate"> </param>
        public static void ConvertToTiff(string file, string outputFileName, float pageFillRate = 0)
        {
            // Create image collection from the pages.
            using (var pages = new ImageCollection())
            {
                try
                {
                    // Try to add the page to process.
                    try
                    {
                        pages.Add(file);
                    }
                    catch (Exception e)
                    {
                        _Log.Debug("Cannot convert file " + file + " to Tiff-Document. " + e.Message, e);
                        return;
                    }

                    // Get compression.
                    var tiffCompression = AutoDetectTiffCompression(pages);

                    using (TiffEncoder encoder = new TiffEncoder(true))
                    {
                        // Set compression
                        encoder.Settings.Compression = tiffCompression;

                        // Do not write images in strips.
                        encoder.Settings.UseStrips = false;

                        using (ImageCollection pagesWithoutEmptyPages = new ImageCollection())
                        {
                            for (int i = 0; i < pages.Count; i++)
                            {
                                VintasoftImage page = pages[i];

                                if (!IsImageValid(page))
                                    continue;

                                var isEmpty = false;

                                if (pageFillRate > 0)
                                    isEmpty = CheckIfPageIsEmpty(page, pageFillRate, i);

                                if (!isEmpty)
                                    pagesWithoutEmptyPages.Add(page);
                            }

                            // Save image collection to specified filename.
                            if (pagesWithoutEmptyPages.Count > 0)
                                pagesWithoutEmptyPages.SaveSync(outputFileName, encoder);
                            else
                                throw new InvalidDataException("Document does not contain pages.");

                            // Dispose the image collection.
                            pagesWithoutEmptyPages.ClearAndDisposeItems();
                        }
                    }
                }
                finally
                {
                    // Dispose the image collection.
                    pages.ClearAndDisposeItems();
                }
            }
        }

        /// <summary>
        /// Converts the files that are set in the file list to a Tiff-Document.
        /// </summary>
        /// <param name="files">A list of all files that should be in one file.</param>
        /// <param name="outputFileName">The name of the output file.</param>
        /// <param name="pageFillRate"> </param>
        public static void ConvertToTiff(List<TelmevioFile> files, string outputFileName, float pageFillRate = 0)
        {
            // Create image collection from the pages.
            var pages = new ImageCollection();

            try
            {
                // Iterate through all images.
                foreach (var file in files)
                {
                    // Verify if page is valid.
                    if (file.Convertible)
                        pages.Add(file.Path);
                }

                // Check if images are valid for the further operations.
                if (pages.Count == 0)
                {
                    _Log.Debug("pagesForTiff.Count is zero. Nothing to convert.");
                    return;
                }

                // Set render settings.
                if (!DisableRendering)
                    SetRenderingSettings(ref pages);

                using (TiffEncoder encoder = new TiffEncoder(true))
                {
                    // Set compression
                    encoder.Settings.Compression = AutoDetectTiffCompression(pages);

                    // Do not write images in strips.
                    encoder.Settings.UseStrips = false;

                    using (ImageCollection pagesWithoutEmptyPages = new ImageCollection())
                    {
                        for (int i = 0; i < pages.Count; i++)
                        {
                            VintasoftImage page = pages[i];

                            if(!IsImageValid(page))
                                continue;

                            var isEmpty = false;

                            if (pageFillRate > 0)
                                isEmpty = CheckIfPageIsEmpty(page, pageFillRate, i);

                            if (!isEmpty)
                            {
                                pagesWithoutEmptyPages.Add(page);
                            }
                        }

                        // save pages to Tiff
                        // Save image collection to specified filename.
                        if (pagesWithoutEmptyPages.Count > 0)
                            pagesWithoutEmptyPages.SaveSync(outputFileName, encoder);
                        else
                            throw new InvalidDataException("Document does not contain pages.");

                        // Dispose the image collection.
                        pagesWithoutEmptyPages.ClearAndDisposeItems();
                    }
                }
            }
            finally
            {
                // Dispose the image collection.
                pages.ClearAndDisposeItems();
            }
        }

        /// <summary>
        /// Converts the files that are set in the file list to a Tiff-Document.
        /// <remarks>Please dispose the stream after you are done using it.</remarks>
        /// </summary>
        /// <param name="file">The file that should be converted to image.</param>
        /// <param name="onlyFirstPage">Flag that indicates we want to convert only first page.</param>
        public static Stream ConvertToImage(string file, bool onlyFirstPage = false)
        {
            var imageStream = new MemoryStream();

            // Create image collection from the pages.
            ImageCollection pages = new ImageCollection();

            try
            {
                // Try to add the page to process.
                pages.Add(file);

                // Loop to remove the page not to be converted.
                while (onlyFirstPage && pages.Count > 1)
                {
                    // Get last index of the pages collection.
                    var lastIndex = pages.Count - 1;

                    // Dispose the page.
                    pages[lastIndex].Dispose();

                    // Remove the page from collection.
                    pages.RemoveAt(lastIndex);
                }
            }
            catch
            {
                _Log.DebugFormat("Cannot convert file {0} to image.", file);
                // Returns null on a load failure. On success the caller owns the returned stream,
                // and it is positioned at its end after the save.
                return null;
            }

            try
            {
                // Rendering at 300 dpi fixes the resolution that vector pages such as PDFs are
                // rasterized at.
                pages.SetRenderingSettings(new RenderingSettings(300, 300, InterpolationMode.HighQualityBicubic, SmoothingMode.None));
                using (var encoder = new TiffEncoder(true))
                {
                    encoder.Settings.Compression = InternalImageCompression;
                    encoder.Settings.UseStrips = false;
                    encoder.Settings.SaveJpegAsGrayscale = true;

                    pages.SaveSync(imageStream, encoder);
                }
            }
            finally
            {
                pages.ClearAndDisposeItems();
                pages.Dispose();
            }

            return imageStream;
        }

        /// <summary>
        /// Converts the files that are set in the file list to a Tiff-Document for multiple print pages.
        /// </summary>
        /// <param name="file">The file that should be converted to image.</param>
        /// <param name="outputFileName">The file name for the output files.</param>
        /// <param name="pageFillRate"> </param>
        public static List<string> ConvertToDwTiff(string file, string outputFileName, float pageFillRate = 0)
        {
            // Create image collection from the pages.
            var pages = new ImageCollection();

            try
            {
                // Try to add the page to process.
                pages.Add(file);
            }
            catch
            {
                _Log.DebugFormat("Cannot convert file {0} to DWTiff-Document.", file);
                return null;
            }

            // Set render settings.
            if( !DisableRendering )
                SetRenderingSettings(ref pages);
            var createdImages = new List<string>();

            using (TiffEncoder encoder = new TiffEncoder(true))
            {
                // Set compression
                encoder.Settings.Compression = AutoDetectTiffCompression(pages);

                // Do not write images in strips.
                encoder.Settings.UseStrips = false;

                // Get the output file name without its extension.
                var fileOut = Path.ChangeExtension(outputFileName, null);

                // Variable to give the images different filenames.
                var page = 0;

                // Loop through all pages.
                for (int i = 0; i < pages.Count; i++)
                {
                    VintasoftImage image = pages[i];

                    if (!IsImageValid(image))
                        continue;

                    var isEmpty = false;

                    if (pageFillRate > 0)
                        isEmpty = CheckIfPageIsEmpty(image, pageFillRate, i);

                    if (!isEmpty)
                    {
                        // Numbers count only the pages that were written, so skipped blank or
                        // invalid pages leave no gaps: name_1, name_2 and so on.
                        var currentOutPutFile = String.Format("{0}_{1}.dwtiff", fileOut, ++page);
                        image.Save(currentOutPutFile, encoder);

                        // Add the file to file list.
                        createdImages.Add(currentOutPutFile);
                    }
                }
            }

            // Dispose the image collection.
            pages.ClearAndDisposeItems();

            // Return the list of file paths of the created files.
            return createdImages;
        }

        /// <summary>
        /// This method scales a image size with pretained ratio and returns a size that has the specified new height and width.
        /// </summary>
        /// <param name="originalWidth"></param>
        /// <param name="originalHeight"></param>
        /// <param name="newHeight"></param>
        /// <param name="newWidth"></param>
        /// <returns></returns>
        public static SizeF GetResizedSize(float originalWidth, float originalHeight, float newHeight, float newWidth)
        {
            // The smaller of the two ratios is used so the result fits inside both limits while
            // keeping the aspect ratio. For 2000x1000 into 500x500: ratios 0.25 and 0.5, result
            // 500x250. Note that newHeight comes before newWidth in the parameters. A zero
            // original dimension divides to infinity or NaN.
            var percentWidth = newWidth / originalWidth;
            var percentHeight = newHeight / originalHeight;
            var percent = percentWidth < percentHeight ? percentWidth : percentHeight;

            return new SizeF(originalWidth * percent, originalHeight * percent);
        }

        /// <summary>
        /// Splits one file into two or more files at the forwarded positions.
        /// </summary>
        /// <param name="file">The forwarded file that should be splitted.</param>
        /// <param name="pagesToSplit">Contains the page numbers, the Split function searches for.</param>
        /// <returns>Returns the file paths of the generated documents</returns>
        public static List<TelmevioFile> SplitFileAtPages(TelmevioFile file, List<int> pagesToSplit)
        {
            return SplitFileAtPages(file, pagesToSplit, false);
        }

        /// <summary>
        /// Splits one file into two or more files at the forwarded positions.
        /// </summary>
        /// <param name="file">The forwarded file that should be splitted.</param>
        /// <param name="pagesToSplit">Contains the page numbers, the Split function searches for.</param>
        /// <param name="removeSplitPage">If true, the splitpages will be removed.</param>
        /// <param name="splitAfterPage"> </param>
        /// <returns>Returns the file paths of the generated documents</returns>
        public static List<TelmevioFile> SplitFileAtPages(TelmevioFile file, List<int> pagesToSplit, bool removeSplitPage, bool splitAfterPage = false)
        {
            var splittedFiles = new List<TelmevioFile>();

            if (pagesToSplit.Count == 0)
                return splittedFiles;

            var isValid = VerifyImageFormat(file);

            if (!isValid)
                return splittedFiles;

            var pages = new ImageCollection();
            pages.Add(file.Path);

            if (pages.Count == 0)
            {
                _Log.Debug("There are no images to split in file: " + file.Path);
                return splittedFiles;
            }

            // Taken before any insert below, so only a 0 passed by the caller causes the first
            // document's split page to be removed as well, and only a last page index passed by
            // the caller causes the final document's last page to be removed.
            var removeFirstPage = pagesToSplit.Contains(0);
            var removeLastPage = pagesToSplit.Contains(pages.Count - 1);

            // Split-before mode: page 0 is added as a split point so the loop has a start for the
            // first output document. removeFirstPage is read before this insert, so it reflects
            // only the caller's list.
            if ( !splitAfterPage && !pagesToSplit.Contains(0))
                pagesToSplit.Insert(0, 0);

            // Split-after mode: the last page index is added so the final pages form their own
            // document.
            if (splitAfterPage && !pagesToSplit.Contains(pages.Count - 1))
                pagesToSplit.Add(pages.Count - 1);

            if (!DisableRendering)
                SetRenderingSettings(ref pages);

            // The encoder is chosen from the source file's extension, so each split document keeps
            // the source format. Compression is set per format below.
            var encoder = AvailableEncoders.CreateEncoder(file.Path);

            if (encoder.Name.Equals("Pdf"))
            {
                ((PdfEncoder)encoder).Settings.Compression = AutoDetectPdfCompression(pages[0]);

                // Register pdf encoder events.                        
                ((PdfEncoder)encoder).ImageSaving += PdfEncoder_ImageSaving;
            }
            else if(encoder.Name.Equals("Tiff"))
            {
                ((TiffEncoder) encoder).Settings.Compression = AutoDetectTiffCompression(pages);
            }

            var pagesTmp = new ImageCollection();
            
            try
            {
                // Remove the first page if it is a pageToSplit.
                var firstPageIsRemoved = false;

                // Pages collect in pagesTmp until a split point or the last page, then pagesTmp is
                // written out and emptied. For 6 pages, split-before with pagesToSplit {0, 3},
                // IsSplitPage is true at i = 2 and i = 5, which gives pages 0-2 and 3-5.
                for (var i = 0; i < pages.Count; i++)
                {
                    // An invalid page is left out, but the split check below still runs for it.
                    if (IsImageValid(pages[i]))
                        pagesTmp.Add(pages[i]);

                    // Check if the current page is a pageToSplit.
                    if (IsSplitPage(splitAfterPage, i, pagesToSplit) || i == pages.Count - 1)
                    {
                        if (removeSplitPage && pagesTmp.Count > 0)
                        {
                            // Split-before mode: the first document keeps its split page unless the
                            // caller asked for page 0. Every later document loses its first page,
                            // because firstPageIsRemoved is set after the first document is written.
                            // Split-after mode: each document loses its last page, the split page,
                            // except the final one when the caller did not ask for the last page.
                            if (splitAfterPage ? (i < pages.Count - 1 || removeLastPage) : (firstPageIsRemoved || removeFirstPage))
                            {
                                var removeIndex = splitAfterPage ? pagesTmp.Count - 1 : 0;
                                _Log.InfoFormat("Removing {0} page of new document", splitAfterPage ? "last" : "first");
                                pagesTmp[removeIndex].Dispose();
                                pagesTmp.RemoveAt(removeIndex);
                            }
                        }

                        if (pagesTmp.Count > 0)
                        {
                            // Build the path where the outputfile should be saved.
                            var splittedFileName = FileSystem.GetTemporaryFile(file.FileInfo.Extension);

                            // Set we info for Get/Ungroup Command to the return value
                            splittedFiles.Add(new TelmevioFile {Convertible = true, Path = splittedFileName});

                            // Check if the file is a DWTIFF file.
                            string originalSplittedFileName = splittedFileName;
                            // Files with a .dwtiff extension are renamed to .tif for the save and
                            // renamed back afterwards. This keeps the write going through a .tif path
                            // while the caller still gets the original name.
                            if (Path.GetExtension(splittedFileName).ToLower().Equals(".dwtiff"))
                            {
                                _Log.Debug("DWTIFF Extension detected. Temporarily changing extension to TIF.");
                                splittedFileName = Path.ChangeExtension(splittedFileName, ".tif");

                                File.Move(originalSplittedFileName, splittedFileName);
                            }

                            if (!DisableRendering)
                                SetRenderingSettings(ref pagesTmp);

                            // Write the new document.
                            pagesTmp.SaveSync(splittedFileName, encoder);

                            // Clean up.
                            pagesTmp.ClearAndDisposeItems();

                            // Additional cleanup for PDF-Documents.
                            if (encoder.Name.Equals("Pdf"))
                            {
                                // Each split PDF has its bookmarks and structure tree cleared, then
                                // Pack rewrites the file.
                                using (var pdfDoc = new PdfDocument(splittedFileName))
                                {
                                    if (pdfDoc.Bookmarks != null && pdfDoc.Bookmarks.Count > 0)
                                        pdfDoc.Bookmarks.Clear();

                                    pdfDoc.RemoveStructureTree();
                                    pdfDoc.Pack();
                                }
                            }

                            if (!originalSplittedFileName.Equals(splittedFileName, StringComparison.InvariantCultureIgnoreCase))
                            {
                                File.Move(splittedFileName, originalSplittedFileName);
                            }
                        }
                        else
                            _Log.Warn("The current splitted document does not contain any page. The first page has been removed: " + (removeSplitPage).ToString());

                        // Set even when nothing was written, so from the second document on the split
                        // page is always removed when removeSplitPage is true.
                        firstPageIsRemoved = true;
                    }
                }

                // The handler is attached to the static event method, so it is detached here once all
                // documents are written.
                if(encoder is PdfEncoder)
                    // Unregister pdf encoder events.                        
                    ((PdfEncoder)encoder).ImageSaving -= PdfEncoder_ImageSaving;
            }
            finally
            {
                // Clean up.
                pages.ClearAndDisposeItems();
                pagesTmp.ClearAndDisposeItems();
                encoder.Dispose();
            }

            // Return the file paths of splitted files.
            return splittedFiles;
        }

        /// <summary>
        /// Checks if a page with the specified index is contained in the given List to split at.
        /// </summary>
        /// <param name="splitAfterPage"></param>
        /// <param name="currentPage"></param>
        /// <param name="pagesToSplit"></param>
        /// <returns></returns>
        private static bool IsSplitPage(bool splitAfterPage, int currentPage, List<int> pagesToSplit)
        {
            if (splitAfterPage)
            {
                return pagesToSplit.Contains(currentPage);
            }
            else
            {
                // This is for older entries with a wrong starting point for splitting.
                return pagesToSplit.Contains(currentPage + 1);
            }
        }

        /// <summary>
        /// Creates a thumbnail with the forwarded size for the first document of the forwarded file.
        /// </summary>
        /// <remarks>
        /// As this functions only creates a Thumbnail of two documents, the given file shouldn't be to large. Due to that the whole file has to be loaded into the stream.
        /// </remarks>
        /// <param name="file">The file that should be resized.</param>
        /// <param name="size">The new size of the file.</param>
        /// <returns>The resized thumbnail.</returns>
        public static Image GetThumbnail(TelmevioFile file, Size size)
        {
            // Create Imagecollection from the pages.
            var pages = new ImageCollection();

            try
            {
                // Check if the file has a valid file format.
                var isValid = VerifyImageFormat(file);

                if (!isValid)
                    return null;

                pages.Add(file.Path);

                // Check if there are any pages.
                if (pages.Count == 0)
                    return null;

                // Set render settings.
                SetRenderingSettings(ref pages);

                VintasoftImage firstPage = pages[0];

                // check if there was an error during loading
                if (pages[0].LoadingError)
                    throw new Exception("Unable to load the image: " + pages[0].LoadingErrorString);

                using (VintasoftImage thumbnail = firstPage.GetThumbnail(size))
                {
                    Image bitmap = thumbnail.GetAsBitmap();

                    return bitmap;
                }
            }
            finally
            {
                // Dispose the image.
                pages.ClearAndDisposeItems();
            }
        }

        /// <summary>
        /// Creates a bitmap of the first file and returns it.
        /// </summary>
        /// <param name="file">The file that should be converted to a bitmap.</param>
        /// <returns></returns>
        public static Image GetImage(TelmevioFile file)
        {
            Stream pdfStream = null;
            PdfDocument pdfDocument = null;
            var pages = new ImageCollection();

            try
            {
                // Check if the file has a valid file format.
                var isValid = VerifyImageFormat(file);

                if (!isValid)
                    return null;

                // Special Handling for PDF-Documents
                if (file.Path.EndsWith(".pdf", true, CultureInfo.InvariantCulture))
                {
                    // PDFs are opened through PdfDocumentController with a custom font programs
                    // controller before the pages are added from the same stream.
                    pdfStream = new FileStream(file.Path, FileMode.Open, FileAccess.Read);

                    pdfDocument = PdfDocumentController.OpenDocument(pdfStream);

                    pdfDocument.FontProgramsController = new CustomFontProgramsController();

                    pages.Add(pdfStream);
                }
                else
                {
                    pages.Add(file.Path);
                }


                // Set render settings.
                SetRenderingSettings(ref pages);

                // Check if images are valid for the further operations.
                if (pages.Count == 0)
                    return null;

                Bitmap bitmap = pages[0].GetAsBitmap();

                try
                {
                    // check if there was an error during loading
                    if (pages[0].LoadingError)
                    {
                        var loadingError = pages[0].LoadingErrorString;

                        if (loadingError.Contains("Vintasoft.Imaging.Codecs.ImageFiles.Jbig2.Jbig2File"))
                            throw new Exception("The image you are trying to load contains JBIG2 compression. Please contact your StorageRobot Partner to get information about the StorageRobot Jbig2 Module.");

                        // Errors in font programs of PDF-Documents are ignored.
                        if (!loadingError.StartsWith("Runtime error in fonts", StringComparison.InvariantCultureIgnoreCase))
                            throw new Exception("Unable to load the image: " + loadingError);
                    }
                }
                catch
                {
                    // The bitmap is not handed out, so it is released here.
                    bitmap.Dispose();
                    throw;
                }


                return bitmap;
            }
            finally
            {
                // The stream and document are disposed in their own try block so a dispose error
                // cannot stop the page cleanup below.
                try
                {
                    pdfStream?.Dispose();
                    pdfDocument?.Dispose();
                }
                catch
                {
                    // Do not care
                }

                // Dispose the images.
                pages.ClearAndDisposeItems();
            }
        }

        /// <summary>
        /// Detects the new compression needed for the forwarded image collection and returns it in dependence of an encoding image collection.
        /// </summary>
        /// <param name="images"></param>
        /// <returns></returns>
        public static TiffCompression AutoDetectTiffCompression(ImageCollection images)
        {
            // Check if all images are 1-Bit per Pixel.
            var bitonalTiffCompatible = true;
            // Ccitt4 only fits bitonal data, so it is used only when every image is 1 bit per
            // pixel. A single colour or grey page switches the whole file to Jpeg. An empty
            // collection counts as bitonal.
            for (var i = 0; i < images.Count; i++)
            {
                if (images[i].BitsPerPixel != 1)
                {
                    bitonalTiffCompatible = false;
                    break;
                }
            }

            //Set compression
            return (bitonalTiffCompatible) ? TiffCompression.Ccitt4 : TiffCompression.Jpeg;
        }

        /// <summary>
        /// Detect compression for the specified image and returns it for PDF Encoding
        /// </summary>
        /// <param name="image">Specified image for detecting compression</param>
        private static PdfImageCompression AutoDetectPdfCompression(VintasoftImage image)
        {
            // Check if image decoder is not PDFDecoder
            if (!image.SourceInfo.DecoderName.ToLower().Contains("pdf"))
            {
                return image.BitsPerPixel == 1 ? PdfImageCompression.CcittFaxG42D : PdfImageCompression.Zip;
            }

            PdfImageCompression compression = PdfImageCompression.Auto;

            // Get PdfPage which contains an image
            PdfPage pdfPage = PdfDocumentController.GetPageAssociatedWithImage(image);

            // Check if PdfPage is contains only one image
            if (pdfPage.IsImageOnly)
            {
                if (pdfPage.BackgroundImage.Compression == PdfCompression.None)
                {
                    compression = PdfImageCompression.Zip;
                }
                else if ((pdfPage.BackgroundImage.Compression & PdfCompression.CcittFax) != 0)
                {
                    compression = PdfImageCompression.CcittFaxG42D;
                }
                else if ((pdfPage.BackgroundImage.Compression & PdfCompression.Flate) != 0)
                {
                    compression = PdfImageCompression.Zip;
                }
                else if ((pdfPage.BackgroundImage.Compression & PdfCompression.Lempel_Ziv_Welch) != 0)
                {
                    compression = PdfImageCompression.Lzw;
                }
                else if ((pdfPage.BackgroundImage.Compression & PdfCompression.Dct) != 0)
                {
                    compression = PdfImageCompression.Jpeg;
                }

                // An LZW flag is merged into whatever was picked above. A page with DCT plus LZW
                // ends up as Jpeg | Lzw.
                if ((pdfPage.BackgroundImage.Compression & PdfCompression.Lempel_Ziv_Welch) != 0)
                {
                    compression |= PdfImageCompression.Lzw;
                }
            }
            return compression;
        }

        /// <summary>
        /// Runs IsImageBlankCommand with fillRate as MaxNoiseLevel; returns true only when the
        /// command reports the page blank. A fillRate of zero or below always returns false, so
        /// callers pass 0 to keep every page. If the command throws, the error is logged and Result
        /// is read as it stands after the failure. pageNumber is used only in log messages; -1
        /// means no page number was given.
        /// </summary>
        public static bool CheckIfPageIsEmpty(VintasoftImage image, float fillRate, int pageNumber = -1)
        {
            // Check if the check should not be executed.
            if (fillRate <= 0)
                return false;

            // Stays false unless the blank check succeeded and reported a blank page.
            var isEmpty = false;

            var isBlankCommand = new IsImageBlankCommand();

            try
            {
                isBlankCommand.MaxNoiseLevel = fillRate;
                isBlankCommand.ExecuteInPlace(image);
            }
            catch (Exception ex)
            {
                _Log.Error("Get NoiseLevel Error: " + ex.Message);
            }

            if (isBlankCommand.Result)
            {
                isEmpty = true;
                // NoiseLevel is logged with the P8 format, a percentage with eight decimals, so
                // 0.0012 prints as 0.12000000 %.
                _Log.InfoFormat("Page {0} fillrate: {1:P8} - Page will be deleted.", pageNumber, isBlankCommand.NoiseLevel);
            }
            else
            {
                _Log.DebugFormat("Page {0} fillrate: {1:P8}", pageNumber, isBlankCommand.NoiseLevel);
            }

            // Return flag.
            return isEmpty;
        }

        public static List<int> GetPagesToSplit(string file, int splitAtPage)
        {
            var pagesToSplit = new List<int>();

            using (var pages = new ImageCollection())
            {
                try
                {
                    // Try to add the page to process.
                    pages.Add(file);
                }
                catch
                {
                    _Log.Error("Cannot split this file type.");
                    return new List<int>();
                }

                // Indices step by splitAtPage, so 7 pages with splitAtPage 3 give {0, 3, 6}.
                // splitAtPage must be positive, or the loop never ends.
                for (var i = 0; i < pages.Count; i += splitAtPage)
                    pagesToSplit.Add(i);

                pages.ClearAndDisposeItems();
            }

            return pagesToSplit;
        }

        #endregion

        #region Internal Function

        /// <summary>
        /// Set the correct rendering settings.
        /// </summary>
        internal static void SetRenderingSettings(ref ImageCollection imageCollection)
        {
            // Check if imageCollection is initialized.
            if (imageCollection == null)
                return;

            // Set Rendering Settings on the ImageCollection.
            imageCollection.SetRenderingSettings(new RenderingSettings(300, 300, InterpolationMode.HighQualityBicubic, SmoothingMode.None));
        }

        internal static void SetRenderingSettings(ref VintasoftImage image)
        {
            // If image is not valid return.
            if (!IsImageValid(image))
                return;

            // Set rendering settings.
            image.RenderingSettings = new RenderingSettings(300, 300, InterpolationMode.HighQualityBicubic, SmoothingMode.None);
        }


        /// <summary>
        /// Creates an encoder to save OutputImages without changing the TIFF-Compression.
        /// </summary>
        /// <param name="filename">The name of an Tiff-File which Encoder should be cloned.</param>
        /// <param name="createNewFile"></param>
        /// <returns>Returns the cloned encoder from the passed Tiff-File.</returns>
        public static TiffEncoder GetTiffEncoder(string filename, bool createNewFile)
        {
            // Compression is copied from the first page of the given TIFF, and JPEG quality is
            // raised to 100 so pages saved again lose as little quality as possible.
            TiffEncoder encoder = new TiffEncoder(createNewFile);

            using (TiffFile sourceTiff = new TiffFile(filename, true))
            {
                TiffPage firstPage = sourceTiff.Pages[0];
                encoder.Settings.Compression = firstPage.Compression;

                if (firstPage.Compression == TiffCompression.Jpeg)
                {
                    encoder.Settings.JpegQuality = 100;
                }


                // Write images in multiple chunks.
                encoder.Settings.RowsPerStrip = 1;

                encoder.Settings.UseStrips = false;
            }

            return encoder;
        }

        /// <summary>
        /// Automatically Decides which operations for AutoRotate should be used.
        /// </summary>
        /// <returns>Path to modified file in TEMP directory</returns>
        public static string AutoRotate(string file)
        {
            // Returns the original path unchanged when the file cannot be loaded, and a new
            // temporary file otherwise.
            string tempFileName = FileSystem.GetTemporaryFile(Path.GetExtension(file));

            using (ImageCollection images = new ImageCollection())
            {
                try
                {
                    images.Add(file);
                }
                catch
                {
                    _Log.DebugFormat("Cannot apply auto rotation to file {0}", file);
                    return file;
                }

                // Pages are processed in parallel and independently. The order is deskew,
                // despeckle, then text orientation, on each page in place.
                Parallel.ForEach(images.Cast<VintasoftImage>(), image =>
                {
                    if (!IsImageValid(image)) return;

                    // Deskew the image if document is not skewed.
                    DeskewCommand deskewCommand = new DeskewCommand();
                    deskewCommand.ExecuteInPlace(image);

                    // Removing speckles (small dots) in the image.
                    DespeckleCommand despeckleCommand = new DespeckleCommand();
                    despeckleCommand.ExecuteInPlace(image);

                    // Rotate the Image to the correct angle.
                    AutoTextOrientationCommand rotateCommand = new AutoTextOrientationCommand();
                    rotateCommand.ExecuteInPlace(image);
                });



                images.SaveSync(tempFileName);
                images.ClearAndDisposeItems();
            }

            return tempFileName;
        }


        public static void ProtectPdfFile(string file, string password )
        {
            // Every permission is granted except assembling the document and filling in existing
            // form fields.
            UserAccessPermissions permissions =
                UserAccessPermissions.All & (~UserAccessPermissions.AssembleDocument & ~UserAccessPermissions.FillInExistingFields);

            // The same password is used as both user and owner password, with AES 128-bit
            // encryption.
            var encryptionSystem = new EncryptionSystem(EncryptionAlgorithm.AES, 128, password, password, permissions);
            using (var pdfDocument = new PdfDocument(file))
            {
                pdfDocument.Pack(PdfFormat.Pdf_16, encryptionSystem);
            }
        }

        public static string MergePdfFiles(List<TelmevioFile> sourceFiles)
        {
            string targetFile = FileSystem.GetTemporaryFile("pdf");
            using (var pdfDocument = new PdfDocument(targetFile, PdfFormat.Pdf_17))
            {
                foreach (TelmevioFile sourceFile in sourceFiles)
                {
                    int pageCount = 0;
                    using (var currentFile = new PdfDocument((string)sourceFile))
                    {
                        foreach (PdfPage pdfPage in currentFile.Pages)
                        {
                            pageCount++;

                            pdfDocument.Pages.Add(pdfPage);

                            // Changes are saved every 10 pages and again at the end of each source
                            // file.
                            if (pageCount % 10 == 0)
                                pdfDocument.SaveChanges();
                        }

                        pdfDocument.SaveChanges();
                    }
                }
            }

            return targetFile;
        }

        #endregion
    }
}
