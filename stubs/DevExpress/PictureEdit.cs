// Stand-in for DevExpress.XtraEditors.PictureEdit (DevExpress WinForms, not served):
// a PictureBox that draws its image and then raises Paint, so callers can draw on top.
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// Image editor: shows <see cref="PictureBox.Image"/>; mouse events use client coordinates.
    /// </summary>
    public class PictureEdit : PictureBox
    {
    }
}
