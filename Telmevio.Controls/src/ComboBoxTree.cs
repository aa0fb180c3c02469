namespace Telmevio.Controls
{
    using System.Windows.Forms;

    /// <summary>
    /// The control that the obsolete ToolStripComboBoxTree hosts. Its successor is PlaceholderComboBox.
    /// </summary>
    public class ComboBoxTree : Control
    {
        /// <summary>
        /// Lets the drop-down grow to fit its entries.
        /// </summary>
        public bool AutoResizeDropDown { get; set; }
    }
}
