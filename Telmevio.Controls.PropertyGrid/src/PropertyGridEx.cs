using System.Drawing;
using System.Windows.Forms;

namespace Telmevio.Controls.Telmevio.Controls
{
    /// <summary>
    /// A <see cref="PropertyGrid"/> that can show a list of <see cref="CustomProperty"/> rows
    /// instead of an object's properties, and that hands out its tool strip and help labels.
    /// </summary>
    public class PropertyGridEx : PropertyGrid
    {
        #region private members

        private readonly CustomPropertyCollection _item = new CustomPropertyCollection();
        private bool _showCustomProperties;
        private Label _docCommentTitle;
        private Label _docCommentDescription;
        private ToolStrip _toolStrip;

        #endregion private members

        #region ctor

        /// <summary>
        /// Looks up the grid's own tool strip and help labels among its child controls, so the
        /// designer code can style them.
        /// </summary>
        public PropertyGridEx()
        {
            FindParts(this);
            _toolStrip = _toolStrip ?? new ToolStrip();
            _docCommentTitle = _docCommentTitle ?? new Label();
            _docCommentDescription = _docCommentDescription ?? new Label();
        }

        /// <summary>
        /// The help pane holds two labels, the title in bold.
        /// </summary>
        private void FindParts(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (_toolStrip == null && control is ToolStrip toolStrip)
                    _toolStrip = toolStrip;
                else if (control is Label label && label.Font.Bold)
                    _docCommentTitle = _docCommentTitle ?? label;
                else if (control is Label other)
                    _docCommentDescription = _docCommentDescription ?? other;
                else
                    FindParts(control);
            }
        }

        #endregion ctor

        #region properties

        /// <summary>
        /// The rows shown while <see cref="ShowCustomProperties"/> is set.
        /// </summary>
        public CustomPropertyCollection Item
        {
            get { return _item; }
        }

        /// <summary>
        /// Shows <see cref="Item"/> as the grid's object.
        /// </summary>
        public bool ShowCustomProperties
        {
            get { return _showCustomProperties; }
            set
            {
                _showCustomProperties = value;
                SelectedObject = value ? _item : null;
            }
        }

        /// <summary>
        /// The bold title label of the help pane.
        /// </summary>
        public Label DocCommentTitle
        {
            get { return _docCommentTitle; }
        }

        /// <summary>
        /// The description label of the help pane.
        /// </summary>
        public Label DocCommentDescription
        {
            get { return _docCommentDescription; }
        }

        /// <summary>
        /// An image for the help pane; none is drawn while it is null.
        /// </summary>
        public Image DocCommentImage { get; set; }

        /// <summary>
        /// The grid's tool strip (sort buttons).
        /// </summary>
        public ToolStrip ToolStrip
        {
            get { return _toolStrip; }
        }

        #endregion properties

        /// <summary>
        /// Re-reads the rows of <see cref="Item"/>, which may have been added, removed or given new
        /// values or editors since they were shown.
        /// </summary>
        public override void Refresh()
        {
            if (_showCustomProperties)
                SelectedObject = _item;

            base.Refresh();
        }
    }
}
