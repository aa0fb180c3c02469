using Vintasoft.Imaging.Pdf.Tree.Fonts;

namespace Telmevio.Imaging
{
    /// <summary>
    /// Font programs for PDF previews: fonts a PDF names but does not embed are taken from the system fonts
    /// (fontconfig's substitutes, as the renderer finds them).
    /// </summary>
    public class CustomFontProgramsController : FontProgramsControllerBase
    {
    }
}
