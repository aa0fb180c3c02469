// Stand-in for DevExpress.XtraVerticalGrid.PropertyGridControl (DevExpress WinForms, not served):
// the WinForms PropertyGrid shows and edits the selected object's public properties by category.
using System.Windows.Forms;

namespace DevExpress.XtraVerticalGrid
{
    /// <summary>
    /// Property grid over <see cref="PropertyGrid.SelectedObject"/>.
    /// </summary>
    public class PropertyGridControl : PropertyGrid
    {
    }
}
