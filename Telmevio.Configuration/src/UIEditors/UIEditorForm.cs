using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telmevio.Common;
using Telmevio.Controls;

namespace Telmevio.Configuration.UIEditors
{
    /// <summary>
    /// The dialog both editors share: a multi-line text box, a tool strip with the placeholder
    /// picker, and OK/Cancel. A picked placeholder goes into the text at the caret as "{Name}".
    /// </summary>
    internal class UIEditorForm : Form
    {
        #region private members

        private readonly Dictionary<string, object> _options;

        protected ToolStrip toolStrip;
        protected ToolStripPlaceholderComboBox comboPlaceholders;
        protected TextBox txtValue;
        protected Panel panelTop;
        private FlowLayoutPanel panelButtons;
        private Button btnOk;
        private Button btnCancel;

        #endregion private members

        #region ctor

        /// <summary>
        /// Offers the placeholders of <paramref name="tag"/> by category, without the edited
        /// variable itself (ControlPlaceholderName) and without the categories named in
        /// RemovePlaceholderGroups (separated by ',' or ';').
        /// </summary>
        public UIEditorForm(string caption, string text, ExtendedTagAttribute tag)
        {
            InitializeComponent();
            Text = caption;
            txtValue.Text = text;
            _options = tag?.UIEditorPropertyValues ?? new Dictionary<string, object>();

            string ownName = GetOption<string>("ControlPlaceholderName");

            foreach (Placeholder placeholder in tag?.Placeholders ?? new List<Placeholder>())
                if (placeholder.Name != ownName)
                    comboPlaceholders.ComboBoxTree.AddPlaceholder(placeholder.Category, placeholder.Name, placeholder.Value);

            foreach (string category in (GetOption<string>("RemovePlaceholderGroups") ?? "").Split(',', ';'))
                comboPlaceholders.ComboBoxTree.RemoveCategory(category.Trim());

            comboPlaceholders.ComboBoxTree.PlaceholderSelected += ComboPlaceholdersOnPlaceholderSelected;
        }

        #endregion ctor

        /// <summary>
        /// The edited text.
        /// </summary>
        public string Value
        {
            get { return txtValue.Text; }
        }

        /// <summary>
        /// The <see cref="ExtendedTagAttribute"/> attached to <paramref name="value"/> with
        /// TypeDescriptor.AddAttributes, or null.
        /// </summary>
        public static ExtendedTagAttribute GetExtendedTag(object value)
        {
            return value == null ? null : TypeDescriptor.GetAttributes(value).OfType<ExtendedTagAttribute>().FirstOrDefault();
        }

        /// <summary>
        /// An option of UIEditorPropertyValues, or the type's default when it is not set.
        /// </summary>
        protected T GetOption<T>(string name)
        {
            object value;
            return _options.TryGetValue(name, out value) && value is T ? (T)value : default(T);
        }

        /// <summary>
        /// Puts <paramref name="before"/> and <paramref name="after"/> around the selection and
        /// leaves the caret behind what was inserted.
        /// </summary>
        protected void WrapSelection(string before, string after)
        {
            int start = txtValue.SelectionStart;
            string selected = txtValue.SelectedText;
            txtValue.SelectedText = before + selected + after;
            txtValue.SelectionStart = start + before.Length + selected.Length + after.Length;
            txtValue.Focus();
        }

        /// <summary>
        /// The token replaces the selection, as in the picker's own editor.
        /// </summary>
        private void ComboPlaceholdersOnPlaceholderSelected(object sender, EventArgs<PlaceholderInfo> e)
        {
            txtValue.SelectedText = "";
            WrapSelection("{" + e.Value.Name + "}", "");
        }

        /// <summary>
        /// Starts with the caret at the end rather than the whole text selected.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            txtValue.Select(txtValue.TextLength, 0);
        }

        #region designer

        private void InitializeComponent()
        {
            toolStrip = new ToolStrip();
            comboPlaceholders = new ToolStripPlaceholderComboBox();
            txtValue = new TextBox();
            panelTop = new Panel();
            panelButtons = new FlowLayoutPanel();
            btnOk = new Button();
            btnCancel = new Button();
            SuspendLayout();
            // 
            // toolStrip
            // 
            toolStrip.GripStyle = ToolStripGripStyle.Hidden;
            toolStrip.Items.Add(new ToolStripLabel("Placeholder:"));
            toolStrip.Items.Add(comboPlaceholders);
            comboPlaceholders.ComboBoxTree.PopupSize = new Size(320, 240);
            // 
            // txtValue
            // 
            txtValue.Dock = DockStyle.Fill;
            txtValue.Multiline = true;
            txtValue.AcceptsReturn = true;
            txtValue.AcceptsTab = true;
            txtValue.ScrollBars = ScrollBars.Both;
            txtValue.WordWrap = false;
            // 
            // panelTop
            // 
            panelTop.Dock = DockStyle.Top;
            panelTop.Height = 0;
            // 
            // panelButtons
            // 
            panelButtons.Dock = DockStyle.Bottom;
            panelButtons.Height = 40;
            panelButtons.FlowDirection = FlowDirection.RightToLeft;
            panelButtons.Padding = new Padding(4, 6, 4, 0);
            panelButtons.Controls.Add(btnCancel);
            panelButtons.Controls.Add(btnOk);
            btnOk.Text = "OK";
            btnOk.DialogResult = DialogResult.OK;
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            // 
            // UIEditorForm
            // 
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            ClientSize = new Size(640, 400);
            Controls.Add(txtValue);
            Controls.Add(toolStrip);
            Controls.Add(panelTop);
            Controls.Add(panelButtons);
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion designer
    }
}
