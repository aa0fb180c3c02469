namespace Telmevio.Imaging
{
    /// <summary>
    /// How the text of a region is obtained.
    /// </summary>
    public enum OcrMode
    {
        /// <summary>Read from the PDF's text layer.</summary>
        PdfTextExtraction
    }
}
