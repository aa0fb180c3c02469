using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using Vintasoft.Imaging;
using Vintasoft.Imaging.Pdf.Drawing;
using Vintasoft.Imaging.Pdf.Tree;
using Vintasoft.Imaging.Pdf;

using Telmevio.Common;

namespace Telmevio.Imaging
{
  public class Pdf
  {
    /// <summary>
    /// The static constructor runs once, before any member of Pdf is first used, so these
    /// registrations are in place before any PdfDocument here is opened. A blank server name
    /// selects the first set of registrations.
    /// </summary>
    static Pdf()
    {
      string serverName = Vintasoft.Imaging.ImagingGlobalSettings.ServerName;
      // DEV
      if (String.IsNullOrWhiteSpace(serverName))
      {
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Jane Doe", "jane.doe@company.example", "<DEV_IMAGING_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("<DEV_PDF_READER_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("<DEV_PDF_WRITER_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterOcr("<DEV_OCR_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterDocCleanup("<DEV_DOC_CLEANUP_REGISTRATION_CODE>");
      }
      else
      {
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Example Company", "company.example", "<IMAGING_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("<PDF_READER_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("<PDF_WRITER_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterOcr("<OCR_REGISTRATION_CODE>");
        Vintasoft.Imaging.ImagingGlobalSettings.RegisterDocCleanup("<DOC_CLEANUP_REGISTRATION_CODE>");
      }
    }

    /// <summary>
    /// draws the pages of a given pdf (foreground) as forms on an other pdf page (background)
    /// the mergeMode defines on which pages the background is used.
    /// </summary>
    /// <param name="backgroundFirstPage">path to background pdf file (used for all pdf pages or only the first depending on the mergeMode)</param>
    /// <param name="backgroundFollowingPages">path to background pdf file for the following pages (only needed if mergeMode is set to PdfMergeMode.FollowingPagesDifferent)</param>
    /// <param name="foregroundPdfFile">path of foreground pdf which should be drawn on background</param>
    /// <param name="mergeMode">define how background and foreground should be merged</param>
    /// <param name="overwriteForegroundFile">bool that specifies if the merged result overwrites the foreground pdf file or is written to a new temporary file</param>
    /// <returns>path of the resulting "background/foreground" merge pdf file</returns>
    public static string MergePdf(string backgroundFirstPage, string backgroundFollowingPages, string foregroundPdfFile, PdfMergeMode mergeMode, bool overwriteForegroundFile)
    {
      // All arguments are checked before any file is opened, so a bad path fails without writing
      // output. backgroundFollowingPages is only checked for FollowingPagesDifferent; other modes
      // ignore it.
      if (String.IsNullOrWhiteSpace(backgroundFirstPage))
        throw new ArgumentNullException("backgroundFirstPage");
      if (mergeMode == PdfMergeMode.FollowingPagesDifferent && String.IsNullOrWhiteSpace(backgroundFollowingPages))
        throw new ArgumentNullException("backgroundFollowingPages");
      if (String.IsNullOrWhiteSpace(foregroundPdfFile))
        throw new ArgumentNullException("foregroundPdfFile");
      if (!File.Exists(backgroundFirstPage))
        throw new FileNotFoundException("The specified backgroundFirstPage does not exists");
      if (mergeMode == PdfMergeMode.FollowingPagesDifferent && !File.Exists(backgroundFollowingPages))
        throw new FileNotFoundException("The specified backgroundFollowingPages does not exists");
      if (!File.Exists(foregroundPdfFile))
        throw new FileNotFoundException("The specified foregroundPdfFile does not exists");

      // create stream for merged pdf
      MemoryStream msPdf = new MemoryStream();
      // Declared outside the try so the finally can dispose whichever background documents were
      // opened, including when opening the second one throws.
      PdfDocument backgroundPdfFirstPage = null, backgroundPdfFollowingPages = null;

      try
      {
        // read background pdf files
        backgroundPdfFirstPage = new PdfDocument(backgroundFirstPage);
        if (mergeMode == PdfMergeMode.FollowingPagesDifferent)
          backgroundPdfFollowingPages = new PdfDocument(backgroundFollowingPages);
        string fileName;
        using (PdfDocument newPdf = new PdfDocument())
        {
          // read foreground pdf file
          using (PdfDocument foregroundPdf = new PdfDocument(foregroundPdfFile))
          {
            #region Add Pdf Pages to merged pdf
            // The first pass creates one result page per foreground page, and the second pass
            // draws onto them by the same index. Both loops must keep the same count. An empty
            // foreground gives a result with no pages.
            for (int i = 0; i < foregroundPdf.Pages.Count; i++)
            {
              switch (mergeMode)
              {
                case PdfMergeMode.FirstPageOnly:
                case PdfMergeMode.FollowingPagesOnly:
                case PdfMergeMode.AllPages:
                  // Only page 0 of the background document is ever used, so it must have at least
                  // one page. Other pages are blank and sized like the foreground page. For 3
                  // pages, FirstPageOnly gives background, blank, blank; FollowingPagesOnly gives
                  // blank, background, background.
                  if ((mergeMode == PdfMergeMode.FirstPageOnly && i == 0)
                    || (mergeMode == PdfMergeMode.FollowingPagesOnly && i > 0)
                    || mergeMode == PdfMergeMode.AllPages)
                    newPdf.Pages.Add(backgroundPdfFirstPage.Pages[0]);
                  else
                    newPdf.Pages.Add(foregroundPdf.Pages[i].Size);
                  break;

                case PdfMergeMode.FollowingPagesDifferent:
                  // Page 0 takes the first background file, every later page takes the second one.
                  newPdf.Pages.Add(((i == 0) ? backgroundPdfFirstPage : backgroundPdfFollowingPages).Pages[0]);
                  break;
              }
            }
            #endregion

            #region Draw foreground pdf on merged pdf
            for (int i = 0; i < foregroundPdf.Pages.Count; i++)
            {
              // The scale is foreground crop size over result crop size. For a 595-wide foreground
              // on a 612-wide background, x scales by about 0.972.
              using (Vintasoft.Imaging.Pdf.Drawing.PdfGraphics g = newPdf.Pages[i].GetGraphics())
              {
                // draw background and foreground pdf crop scaled to same size
                g.ScaleTransform(foregroundPdf.Pages[i].CropBox.Width / newPdf.Pages[i].CropBox.Width,
                  foregroundPdf.Pages[i].CropBox.Height / newPdf.Pages[i].CropBox.Height);
                g.DrawPageAsForm(foregroundPdf.Pages[i], newPdf.Pages[i].CropBox);
              }
            }
            #endregion
          }
          // save merged pdf to memory stream
          newPdf.Save(msPdf);
        }

        // copy to resulting pdf file
        fileName = overwriteForegroundFile ? foregroundPdfFile : FileSystem.GetTemporaryFile("pdf");

        // The result is fully saved to memory and the foreground document is already closed, so
        // the foreground path can be rewritten when overwriting. FileMode.Truncate requires the
        // file to exist already.
        using (FileStream fsMergedPdf = new FileStream(fileName, FileMode.Truncate, FileAccess.Write))
        {
          // Save leaves the position after the written data; without rewinding, CopyTo would copy
          // nothing.
          msPdf.Position = 0;
          msPdf.CopyTo(fsMergedPdf);
          fsMergedPdf.Flush();
          fsMergedPdf.Close();
        }
        return fileName;
      }
      catch (Exception)
      {
        throw;
      }
      finally
      {
        // The result and foreground documents are disposed by their using blocks. The backgrounds
        // are disposed here because they may or may not have been opened.
        if (backgroundPdfFirstPage != null) backgroundPdfFirstPage.Dispose();
        if (backgroundPdfFollowingPages != null) backgroundPdfFollowingPages.Dispose();
      }
    }

    /// <summary>
    /// draws the pages of a given pdf (foreground) as forms on an other pdf page (background)
    /// the background is used for every page or only for the first one.
    /// </summary>
    /// <param name="backgroundPdfFile">path of background pdf onto which the foreground should be drawn</param>
    /// <param name="foregroundPdfFile">path of foreground pdf which should be drawn on background</param>
    /// <param name="firstPageOnly">bool that specifies if the background is used for every page or only for the first one</param>
    /// <param name="overwriteForegroundFile">bool that specifies if the merged result overwrites the foreground pdf file or is written to a new temporary file</param>
    /// <returns>path of the resulting "background/foreground" merge pdf file</returns>
    public static string MergePdf(string backgroundPdfFile, string foregroundPdfFile, bool firstPageOnly, bool overwriteForegroundFile)
    {
      if (String.IsNullOrWhiteSpace(backgroundPdfFile))
        throw new ArgumentNullException("backgroundPdfFile");

      if (String.IsNullOrWhiteSpace(foregroundPdfFile))
        throw new ArgumentNullException("foregroundPdfFile");

      if (!File.Exists(backgroundPdfFile))
        throw new FileNotFoundException("The specified backgroundPdfFile does not exists");

      if (!File.Exists(foregroundPdfFile))
        throw new FileNotFoundException("The specified foregroundPdfFile does not exists");

      // create stream for merged pdf
      MemoryStream msPdf = new MemoryStream();

      try
      {
        string fileName;
        using (PdfDocument newPdf = new PdfDocument())
        {
          // read background and foreground pdf files
          using (PdfDocument backgroundPdf = new PdfDocument(backgroundPdfFile))
          {
            using (PdfDocument foregroundPdf = new PdfDocument(foregroundPdfFile))
            {
              #region Add Pdf Pages to merged pdf
              for (int i = 0; i < foregroundPdf.Pages.Count; i++)
              {
                // The background goes on every page, or only on page 0 when firstPageOnly is set.
                // Blank pages take the foreground page size.
                if (firstPageOnly && i != 0)
                  newPdf.Pages.Add(foregroundPdf.Pages[i].Size);
                else
                  newPdf.Pages.Add(backgroundPdf.Pages[0]);
              }
              #endregion

              #region Draw foreground pdf on merged pdf
              for (int i = 0; i < foregroundPdf.Pages.Count; i++)
              {
                using (Vintasoft.Imaging.Pdf.Drawing.PdfGraphics g = newPdf.Pages[i].GetGraphics())
                {
                  // Unlike the mode-based overload, this draws into the MediaBox with no scale
                  // transform.
                  g.DrawPageAsForm(foregroundPdf.Pages[i], newPdf.Pages[i].MediaBox);
                }
              }
              #endregion
            }
          }
          // save merged pdf to memory stream
          newPdf.Save(msPdf);
        }

        // copy to resulting pdf file
        fileName = overwriteForegroundFile ? foregroundPdfFile : FileSystem.GetTemporaryFile("pdf");

        using (FileStream fsMergedPdf = new FileStream(fileName, FileMode.Truncate, FileAccess.Write))
        {
          msPdf.Position = 0;
          msPdf.CopyTo(fsMergedPdf);
          fsMergedPdf.Flush();
          fsMergedPdf.Close();
        }
        return fileName;
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// test each page of pdf for rendering issues & validity in general
    /// </summary>
    public static bool Validate(string path, out List<string> warnings, out List<string> errors)
    {
      warnings = new List<string>();
      errors = new List<string>();

      using (PdfDocument pdfDocument = new PdfDocument(path))
      {
        for (int i = 0; i < pdfDocument.Pages.Count; i++)
        {
          // Messages are cleared per page, so each pass collects only what rendering page i
          // raised.
          pdfDocument.ClearRuntimeMessages();
          // The image is only rendered to trigger runtime messages and is disposed right away.
          VintasoftImage page = pdfDocument.Pages[i].Render();
          page.Dispose();

          foreach (PdfRuntimeMessage message in pdfDocument.RuntimeMessages)
          {
            // Messages that are neither warnings nor errors are ignored.
            if (message is PdfRuntimeWarning)
              warnings.Add(message.Message);
            else if (message is PdfRuntimeError)
              errors.Add(message.Message);
          }
        }
      }

      // True only when no message of either kind was collected. A document with no pages returns
      // true.
      return warnings.Count == 0 && errors.Count == 0;
    }
  }
}
