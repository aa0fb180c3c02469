/*
 * Hosts a ComboBoxTree as a toolbar item and exposes the hosted control for configuration.
 */
namespace Telmevio.Controls
{
    using System;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;

    /// <summary>
    /// Passing true to Obsolete makes any use of this class a compile error, not just a warning.
    /// </summary>
    [Obsolete("Use ToolStripPlaceholderComboBox instead.", true)]
    [ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip)]
    public class ToolStripComboBoxTree: ToolStripControlHost
    {
        public ToolStripComboBoxTree()
            : base(new ComboBoxTree())
        {
            ComboBoxTree.Width = 180;
            ComboBoxTree.AutoResizeDropDown = true;
        }

        public ComboBoxTree ComboBoxTree
        {
            get
            {
                // The as cast yields null if the hosted control is not a ComboBoxTree.
                return Control as ComboBoxTree;
            }
        }
    }
}
