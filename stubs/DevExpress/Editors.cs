// Stand-in for the DevExpress.XtraEditors form, group, label, button, combo, spin, time and check editors
// (DevExpress WinForms, not served), each built on its System.Windows.Forms counterpart.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// A form.
    /// </summary>
    public class XtraForm : Form
    {
    }

    /// <summary>
    /// A push button.
    /// </summary>
    public class SimpleButton : Button
    {
    }

    /// <summary>
    /// A captioned group box.
    /// </summary>
    public class GroupControl : GroupBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// A label that sizes itself to its text. With <see cref="AllowHtmlString"/>, text between &lt;b&gt; and
    /// &lt;/b&gt; is drawn bold and the tags are not shown.
    /// </summary>
    public class LabelControl : Label
    {
        private static readonly Regex _boldTags = new Regex("(</?b>)", RegexOptions.IgnoreCase);
        private static readonly StringFormat _format = CreateFormat();
        private bool _allowHtmlString;
        private Font _boldFont;

        /// <summary>
        /// Creates a self-sizing label.
        /// </summary>
        public LabelControl()
        {
            AutoSize = true;
        }

        private static StringFormat CreateFormat()
        {
            StringFormat format = (StringFormat)StringFormat.GenericTypographic.Clone();
            format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            return format;
        }

        /// <summary>
        /// Renders &lt;b&gt;…&lt;/b&gt; as bold.
        /// </summary>
        public bool AllowHtmlString
        {
            get { return _allowHtmlString; }
            set
            {
                _allowHtmlString = value;
                OnTextChanged(EventArgs.Empty);
            }
        }

        /// <inheritdoc />
        public override Size GetPreferredSize(Size proposedSize)
        {
            if (!_allowHtmlString)
                return base.GetPreferredSize(proposedSize);
            using (Bitmap bitmap = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                float width = 0, height = Font.Height;
                foreach (var run in Runs())
                {
                    SizeF size = g.MeasureString(run.Item1, run.Item2, PointF.Empty, _format);
                    width += size.Width;
                    height = Math.Max(height, size.Height);
                }
                return new Size((int)Math.Ceiling(width) + Padding.Horizontal, (int)Math.Ceiling(height) + Padding.Vertical);
            }
        }

        /// <inheritdoc />
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (_allowHtmlString && AutoSize)
                Size = GetPreferredSize(Size.Empty);
            Invalidate();
        }

        /// <inheritdoc />
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!_allowHtmlString)
            {
                base.OnPaint(e);
                return;
            }
            float x = Padding.Left;
            using (Brush brush = new SolidBrush(ForeColor))
            {
                foreach (var run in Runs())
                {
                    e.Graphics.DrawString(run.Item1, run.Item2, brush, x, Padding.Top, _format);
                    x += e.Graphics.MeasureString(run.Item1, run.Item2, PointF.Empty, _format).Width;
                }
            }
        }

        private IEnumerable<Tuple<string, Font>> Runs()
        {
            if (_boldFont == null || !_boldFont.FontFamily.Equals(Font.FontFamily) || _boldFont.Size != Font.Size)
                _boldFont = new Font(Font, FontStyle.Bold);
            bool bold = false;
            foreach (string part in _boldTags.Split(Text ?? string.Empty))
            {
                if (part.Equals("<b>", StringComparison.OrdinalIgnoreCase))
                    bold = true;
                else if (part.Equals("</b>", StringComparison.OrdinalIgnoreCase))
                    bold = false;
                else if (part.Length > 0)
                    yield return Tuple.Create(part, bold ? _boldFont : Font);
            }
        }
    }

    /// <summary>
    /// A drop-down list. <see cref="EditValue"/> is the chosen item, or any value set from code.
    /// </summary>
    public class ComboBoxEdit : ComboBox
    {
        private object _editValue;

        /// <summary>
        /// Creates the editor.
        /// </summary>
        public ComboBoxEdit()
        {
            Properties = new RepositoryItemComboBox(this);
            Properties.Changed += (s, e) => DropDownStyle = Properties.TextEditStyle == TextEditStyles.DisableTextEditor
                ? ComboBoxStyle.DropDownList
                : ComboBoxStyle.DropDown;
        }

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public RepositoryItemComboBox Properties { get; }

        /// <summary>
        /// The value: the chosen item, or a value set from code even when it is not in the list.
        /// </summary>
        public object EditValue
        {
            get { return _editValue; }
            set
            {
                _editValue = value;
                SelectedIndex = value == null ? -1 : Items.IndexOf(value);
            }
        }

        /// <inheritdoc />
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            if (SelectedIndex >= 0)
                _editValue = SelectedItem;
            base.OnSelectedIndexChanged(e);
        }
    }

    /// <summary>
    /// A number editor with up/down buttons. <see cref="EditValueChanging"/> is raised before every change,
    /// whether from the buttons, typing or code; cancelling it keeps the old value.
    /// </summary>
    public class SpinEdit : NumericUpDown
    {
        /// <summary>
        /// Creates the editor, unbounded within the Int32 range.
        /// </summary>
        public SpinEdit()
        {
            Minimum = int.MinValue;
            Maximum = int.MaxValue;
            Properties.Changed += (s, e) => DecimalPlaces = Properties.IsFloatValue ? 2 : 0;
            DecimalPlaces = 2;
        }

        /// <summary>
        /// Raised before the value changes.
        /// </summary>
        public event ChangingEventHandler EditValueChanging;

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public RepositoryItemSpinEdit Properties { get; } = new RepositoryItemSpinEdit();

        /// <summary>
        /// The value (a decimal).
        /// </summary>
        public object EditValue
        {
            get { return Value; }
            set { ChangeValue(Convert.ToDecimal(value)); }
        }

        /// <inheritdoc />
        public override void UpButton()
        {
            ChangeValue(Value + Increment);
        }

        /// <inheritdoc />
        public override void DownButton()
        {
            ChangeValue(Value - Increment);
        }

        /// <inheritdoc />
        protected override void ValidateEditText()
        {
            decimal typed;
            bool parsed = decimal.TryParse(Text, out typed);
            UserEdit = false;
            if (parsed)
                ChangeValue(typed);
            UpdateEditText();
        }

        /// <summary>
        /// Sends a typed value through <see cref="ValidateEditText"/> (and so through EditValueChanging) when
        /// the editor is left, where NumericUpDown would set it directly.
        /// </summary>
        protected override void UpdateEditText()
        {
            if (UserEdit)
                ValidateEditText();
            else
                base.UpdateEditText();
        }

        private void ChangeValue(decimal value)
        {
            value = Math.Max(Minimum, Math.Min(Maximum, Properties.IsFloatValue ? value : Math.Round(value)));
            if (value == Value)
                return;
            ChangingEventArgs e = new ChangingEventArgs(value);
            EditValueChanging?.Invoke(this, e);
            if (!e.Cancel)
                Value = value;
        }
    }

    /// <summary>
    /// A time-of-day editor. The date part of the value is kept.
    /// </summary>
    public class TimeEdit : DateTimePicker
    {
        /// <summary>
        /// Creates the editor with an HH:mm spin display.
        /// </summary>
        public TimeEdit()
        {
            Format = DateTimePickerFormat.Custom;
            CustomFormat = "HH:mm";
            ShowUpDown = true;
        }

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public RepositoryItemTimeEdit Properties { get; } = new RepositoryItemTimeEdit();

        /// <summary>
        /// The value (a DateTime).
        /// </summary>
        public object EditValue
        {
            get { return Value; }
            set { Value = Convert.ToDateTime(value); }
        }

        /// <summary>
        /// The value, date part included.
        /// </summary>
        public DateTime Time
        {
            get { return Value; }
        }
    }

    /// <summary>
    /// A check box, or with CheckStyle Radio a radio button: checking it, from the mouse or from code,
    /// unchecks the radio editors of the same parent with the same RadioGroupIndex.
    /// </summary>
    public class CheckEdit : CheckBox
    {
        /// <summary>
        /// Creates the editor.
        /// </summary>
        public CheckEdit()
        {
            Properties = new RepositoryItemCheckEdit();
            Properties.Changed += (s, e) =>
            {
                Text = Properties.Caption;
                AutoCheck = !IsRadio;
                Invalidate();
            };
        }

        /// <summary>
        /// The editor's settings.
        /// </summary>
        public RepositoryItemCheckEdit Properties { get; }

        private bool IsRadio
        {
            get { return Properties.CheckStyle == CheckStyles.Radio; }
        }

        /// <inheritdoc />
        protected override void OnClick(EventArgs e)
        {
            if (IsRadio)
                Checked = true;
            base.OnClick(e);
        }

        /// <inheritdoc />
        protected override void OnCheckedChanged(EventArgs e)
        {
            if (IsRadio && Checked && Parent != null && Properties.RadioGroupIndex >= 0)
            {
                foreach (CheckEdit other in Parent.Controls.OfType<CheckEdit>())
                {
                    if (other != this && other.IsRadio && other.Properties.RadioGroupIndex == Properties.RadioGroupIndex)
                        other.Checked = false;
                }
            }
            base.OnCheckedChanged(e);
        }

        /// <inheritdoc />
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!IsRadio)
            {
                base.OnPaint(e);
                return;
            }
            e.Graphics.Clear(Parent?.BackColor ?? BackColor);
            ButtonState state = (Checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive);
            ControlPaint.DrawRadioButton(e.Graphics, new Rectangle(0, (Height - 13) / 2, 13, 13), state);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(17, 0, Width - 17, Height), Enabled ? ForeColor : SystemColors.GrayText,
                                  TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }
    }

    /// <summary>
    /// Modal message box.
    /// </summary>
    public static class XtraMessageBox
    {
        /// <summary>
        /// Shows the text with an icon and the buttons, and returns the button pressed.
        /// </summary>
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            DialogResult[] results;
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel: results = new[] { DialogResult.OK, DialogResult.Cancel }; break;
                case MessageBoxButtons.AbortRetryIgnore: results = new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore }; break;
                case MessageBoxButtons.YesNoCancel: results = new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel }; break;
                case MessageBoxButtons.YesNo: results = new[] { DialogResult.Yes, DialogResult.No }; break;
                case MessageBoxButtons.RetryCancel: results = new[] { DialogResult.Retry, DialogResult.Cancel }; break;
                default: results = new[] { DialogResult.OK }; break;
            }
            Icon image = null;
            switch (icon)
            {
                case MessageBoxIcon.Error: image = SystemIcons.Error; break;
                case MessageBoxIcon.Question: image = SystemIcons.Question; break;
                case MessageBoxIcon.Warning: image = SystemIcons.Warning; break;
                case MessageBoxIcon.Information: image = SystemIcons.Information; break;
            }
            using (XtraForm box = new XtraForm())
            {
                box.Text = caption;
                box.FormBorderStyle = FormBorderStyle.FixedDialog;
                box.StartPosition = FormStartPosition.CenterScreen;
                box.MinimizeBox = box.MaximizeBox = box.ShowInTaskbar = false;
                int left = 12;
                if (image != null)
                {
                    box.Controls.Add(new PictureBox { Image = image.ToBitmap(), Bounds = new Rectangle(12, 12, 32, 32) });
                    left = 56;
                }
                Size textSize = TextRenderer.MeasureText(text, box.Font, new Size(420, int.MaxValue), TextFormatFlags.WordBreak);
                textSize.Width += 8;
                box.Controls.Add(new Label { Location = new Point(left, 14), Size = textSize, Text = text });
                int top = Math.Max(44, 14 + textSize.Height) + 12;
                int width = Math.Max(left + textSize.Width + 12, results.Length * 81 + 12);
                for (int i = 0; i < results.Length; i++)
                {
                    Button button = new Button { Text = results[i].ToString(), DialogResult = results[i], Size = new Size(75, 23) };
                    button.Location = new Point(width - (results.Length - i) * 81, top);
                    box.Controls.Add(button);
                    if (i == 0)
                        box.AcceptButton = button;
                    if (results[i] == DialogResult.Cancel || results.Length == 1)
                        box.CancelButton = button;
                }
                box.ClientSize = new Size(width, top + 35);
                return box.ShowDialog();
            }
        }
    }
}
