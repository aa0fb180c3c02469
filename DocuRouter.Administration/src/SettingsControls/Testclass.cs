/*
 * Holds one filename property whose editor filters its file dialog with "*.*".
 */
using System.Drawing.Design;
using Telmevio.Controls.Telmevio.Controls;

namespace DocuRouter.Administration.SettingsControls
{
    public class Testclass
    {
        [UIFilenameEditor.FileDialogFilterAttribute("*.*")]
        public string Filename { get; set; }
    }
}
