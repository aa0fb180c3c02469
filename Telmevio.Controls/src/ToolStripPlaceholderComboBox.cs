/*
 * Hosts a PlaceholderComboBox as a toolbar item with a fixed starting width and exposes the hosted
 * control.
 */
namespace Telmevio.Controls
{
    using System.Windows.Forms;
    using System.Windows.Forms.Design;

    [ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip)]
    public class ToolStripPlaceholderComboBox : ToolStripControlHost
    {
        public ToolStripPlaceholderComboBox()
                : base(new PlaceholderComboBox())
        {
            // Starts at 180 pixels wide, so callers need not size it.
            ComboBoxTree.Width = 180;
        }

        public PlaceholderComboBox ComboBoxTree
        {
            get
            {
                // The as cast yields null rather than throwing if the hosted control is another
                // type.
                return Control as PlaceholderComboBox;
            }
        }
    }
}
