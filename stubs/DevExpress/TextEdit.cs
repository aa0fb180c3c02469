// Stand-in for DevExpress.XtraEditors.TextEdit, PopupContainerEdit, PopupContainerControl and PopupCloseMode
// (DevExpress WinForms, not served), built on a System.Windows.Forms.TextBox. The popup editor shows its
// PopupContainerControl in a resizable window directly under itself.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// A text box with a cue text (NullValuePrompt) and password masking.
    /// </summary>
    public class TextEdit : Control
    {
        #region Fields
        internal readonly TextBox Box = new TextBox();
        private readonly Label _prompt = new Label();
        private readonly RepositoryItemTextEdit _properties;
        private bool _isNull = true;
        #endregion

        /// <summary>
        /// Creates the editor. Its Properties are an instance of the repository item type registered under
        /// <see cref="EditorTypeName"/>, or the editor's own settings type when none is registered.
        /// </summary>
        public TextEdit()
        {
            EditorClassInfo info = EditorRegistrationInfo.Default.Find(EditorTypeName);
            _properties = info != null
                ? (RepositoryItemTextEdit)Activator.CreateInstance(info.RepositoryType)
                : CreateProperties();
            _properties.Changed += (s, e) => ApplyProperties();

            Box.Dock = DockStyle.Fill;
            _prompt.Dock = DockStyle.Fill;
            _prompt.ForeColor = SystemColors.GrayText;
            _prompt.BackColor = SystemColors.Window;
            Box.Controls.Add(_prompt);
            Controls.Add(Box);
            _prompt.Click += (s, e) => Box.Focus();
            Box.TextChanged += (s, e) =>
            {
                if (Box.TextLength > 0)
                    _isNull = false;
                UpdatePrompt();
                OnTextChanged(e);
            };
            Box.GotFocus += (s, e) => UpdatePrompt();
            Box.LostFocus += (s, e) =>
            {
                UpdatePrompt();
                OnLostFocus(e);
            };
            Box.KeyDown += (s, e) => OnBoxKeyDown(e);
            ApplyProperties();
        }

        #region Properties
        /// <summary>
        /// The name under which the editor is registered.
        /// </summary>
        public virtual string EditorTypeName
        {
            get { return "TextEdit"; }
        }

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public RepositoryItemTextEdit Properties
        {
            get { return _properties; }
        }

        /// <summary>
        /// The text; null clears it and counts as no value.
        /// </summary>
        public override string Text
        {
            get { return Box.Text; }
            set
            {
                Box.Text = value;
                _isNull = value == null;
                UpdatePrompt();
            }
        }

        /// <summary>
        /// The caret position.
        /// </summary>
        public int SelectionStart
        {
            get { return Box.SelectionStart; }
            set { Box.SelectionStart = value; }
        }

        /// <summary>
        /// The number of selected characters.
        /// </summary>
        public int SelectionLength
        {
            get { return Box.SelectionLength; }
            set { Box.SelectionLength = value; }
        }

        /// <inheritdoc />
        protected override Size DefaultSize
        {
            get { return new Size(100, 20); }
        }
        #endregion

        #region Overrides
        internal virtual RepositoryItemTextEdit CreateProperties()
        {
            return new RepositoryItemTextEdit();
        }

        internal virtual void ApplyProperties()
        {
            Box.UseSystemPasswordChar = _properties.UseSystemPasswordChar;
            _prompt.Text = _properties.NullValuePrompt;
            UpdatePrompt();
        }

        internal virtual void OnBoxKeyDown(KeyEventArgs e)
        {
        }

        /// <summary>
        /// Focus goes on to the text box.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Box.Focus();
        }
        #endregion

        private void UpdatePrompt()
        {
            _prompt.Visible = !string.IsNullOrEmpty(_properties?.NullValuePrompt) && Box.TextLength == 0 && !Box.Focused
                              && (_isNull || _properties.NullValuePromptShowForEmptyValue);
        }
    }

    /// <summary>
    /// How a popup was closed.
    /// </summary>
    public enum PopupCloseMode
    {
        /// <summary>Closed by a choice, the button or a click outside.</summary>
        Normal,
        /// <summary>Closed with Esc.</summary>
        Cancel
    }

    /// <summary>
    /// A container shown in the popup of a PopupContainerEdit. It has no border or padding, so its client
    /// coordinates are those of a child docked to fill it.
    /// </summary>
    public class PopupContainerControl : Panel
    {
        /// <summary>
        /// Creates the container, hidden until an editor shows it.
        /// </summary>
        public PopupContainerControl()
        {
            Visible = false;
        }
    }

    /// <summary>
    /// A text editor with a drop-down button that shows <see cref="RepositoryItemPopupContainerEdit.PopupControl"/>
    /// under itself. The button, F4 or Alt+Down opens and closes it; Esc or a click outside closes it.
    /// </summary>
    public class PopupContainerEdit : TextEdit
    {
        private readonly DropDownButton _button = new DropDownButton();
        private PopupForm _popupForm;

        /// <summary>
        /// Creates the editor.
        /// </summary>
        public PopupContainerEdit()
        {
            _button.Dock = DockStyle.Right;
            _button.Click += (s, e) => TogglePopup();
            Controls.Add(_button);
            Box.MouseDown += (s, e) =>
            {
                if (Properties.TextEditStyle == TextEditStyles.DisableTextEditor)
                    TogglePopup();
            };
        }

        /// <inheritdoc />
        public override string EditorTypeName
        {
            get { return "PopupContainerEdit"; }
        }

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public new RepositoryItemPopupContainerEdit Properties
        {
            get { return (RepositoryItemPopupContainerEdit)base.Properties; }
        }

        private bool IsPopupOpen
        {
            get { return _popupForm != null && _popupForm.Visible; }
        }

        /// <summary>
        /// Closes the popup (mode Normal).
        /// </summary>
        public void ClosePopup()
        {
            ClosePopup(PopupCloseMode.Normal);
        }

        /// <summary>
        /// Called after the popup has been shown.
        /// </summary>
        protected virtual void OnPopupShown()
        {
        }

        /// <summary>
        /// Called once after the popup has been hidden.
        /// </summary>
        protected virtual void OnPopupClosed(PopupCloseMode closeMode)
        {
        }

        /// <summary>
        /// Closes the popup and frees its window.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && _popupForm != null)
            {
                ClosePopup(PopupCloseMode.Cancel);
                _popupForm.Dispose();
                _popupForm = null;
            }
            base.Dispose(disposing);
        }

        internal override RepositoryItemTextEdit CreateProperties()
        {
            return new RepositoryItemPopupContainerEdit();
        }

        internal override void ApplyProperties()
        {
            base.ApplyProperties();
            Box.ReadOnly = Properties.TextEditStyle == TextEditStyles.DisableTextEditor;
        }

        internal override void OnBoxKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down))
            {
                TogglePopup();
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.Escape && IsPopupOpen)
            {
                ClosePopup(PopupCloseMode.Cancel);
                e.Handled = true;
            }
        }

        private void TogglePopup()
        {
            if (IsPopupOpen)
                ClosePopup(PopupCloseMode.Normal);
            else
                ShowPopup();
        }

        private void ShowPopup()
        {
            PopupContainerControl control = Properties.PopupControl;
            if (control == null || IsPopupOpen)
                return;
            if (_popupForm == null)
                _popupForm = new PopupForm(this);
            _popupForm.Host(control);
            _popupForm.Location = PointToScreen(new Point(0, Height));
            _popupForm.Show();
            Application.AddMessageFilter(_popupForm);
            OnPopupShown();
        }

        internal void ClosePopup(PopupCloseMode mode)
        {
            if (!IsPopupOpen)
                return;
            Application.RemoveMessageFilter(_popupForm);
            _popupForm.Hide();
            OnPopupClosed(mode);
        }

        /// <summary>
        /// The drop-down arrow. It never takes the focus, so the text keeps its caret.
        /// </summary>
        private sealed class DropDownButton : Control
        {
            public DropDownButton()
            {
                SetStyle(ControlStyles.Selectable, false);
                Width = SystemInformation.VerticalScrollBarWidth;
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                ControlPaint.DrawComboButton(e.Graphics, ClientRectangle, Enabled ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        /// <summary>
        /// The popup window: the hosted control over a size grip. Esc closes it (Cancel); a mouse press in
        /// another window of the application closes it (Normal).
        /// </summary>
        private sealed class PopupForm : Form, IMessageFilter
        {
            private const int WM_LBUTTONDOWN = 0x201, WM_RBUTTONDOWN = 0x204, WM_MBUTTONDOWN = 0x207;
            private readonly PopupContainerEdit _owner;
            private readonly Control _grip = new Control();
            private PopupContainerControl _control;
            private Point _dragStart;
            private Size _sizeAtDragStart;

            public PopupForm(PopupContainerEdit owner)
            {
                _owner = owner;
                FormBorderStyle = FormBorderStyle.None;
                ShowInTaskbar = false;
                StartPosition = FormStartPosition.Manual;
                TopMost = true;
                KeyPreview = true;
                BackColor = SystemColors.ControlDark;
                Padding = new Padding(1);
                _grip.Dock = DockStyle.Bottom;
                _grip.Height = 12;
                _grip.BackColor = SystemColors.Control;
                _grip.Cursor = Cursors.SizeNWSE;
                _grip.Paint += (s, e) => ControlPaint.DrawSizeGrip(e.Graphics, _grip.BackColor,
                    new Rectangle(_grip.Width - 12, 0, 12, 12));
                _grip.MouseDown += (s, e) =>
                {
                    _dragStart = Control.MousePosition;
                    _sizeAtDragStart = Size;
                };
                _grip.MouseMove += (s, e) =>
                {
                    if (e.Button != MouseButtons.Left)
                        return;
                    Point p = Control.MousePosition;
                    Size = new Size(Math.Max(60, _sizeAtDragStart.Width + p.X - _dragStart.X),
                                    Math.Max(40, _sizeAtDragStart.Height + p.Y - _dragStart.Y));
                };
                Controls.Add(_grip);
            }

            protected override bool ShowWithoutActivation
            {
                get { return true; }
            }

            /// <summary>
            /// Puts the control into the window at the control's size, at least as wide as the editor; a newly
            /// given control replaces the last.
            /// </summary>
            public void Host(PopupContainerControl control)
            {
                if (_control != control)
                {
                    if (_control != null)
                    {
                        Controls.Remove(_control);
                        _control.Dock = DockStyle.None;
                    }
                    _control = control;
                    ClientSize = new Size(Math.Max(control.Width, _owner.Width) + 2, control.Height + _grip.Height + 2);
                    control.Dock = DockStyle.Fill;
                    Controls.Add(control);
                    control.BringToFront();
                }
                control.Visible = true;
            }

            protected override void OnKeyDown(KeyEventArgs e)
            {
                base.OnKeyDown(e);
                if (e.KeyCode == Keys.Escape)
                    _owner.ClosePopup(PopupCloseMode.Cancel);
            }

            public bool PreFilterMessage(ref Message m)
            {
                if (m.Msg != WM_LBUTTONDOWN && m.Msg != WM_RBUTTONDOWN && m.Msg != WM_MBUTTONDOWN)
                    return false;
                Control target = Control.FromHandle(m.HWnd);
                if (target == null || target.FindForm() == this || target == _owner || _owner.Contains(target))
                    return false;
                _owner.ClosePopup(PopupCloseMode.Normal);
                return false;
            }
        }
    }
}
