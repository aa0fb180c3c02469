using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Telmevio.Configuration.UIEditors
{
    /// <summary>
    /// Edits a string in a dialog with a placeholder picker. The options come from the
    /// <see cref="ExtendedTagAttribute"/> attached to the edited value: with HtmlEnabled the text is
    /// HTML, and ShowFormatTools, ShowAlignmentTools and ShowFontTools add buttons that put tags
    /// around the selection.
    /// </summary>
    public class UISimpleTypeEditor : UITypeEditor
    {
        /// <summary>
        /// Opens a dialog.
        /// </summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.Modal;
        }

        /// <summary>
        /// Shows the dialog; returns the new text on OK, else the old value.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            ExtendedTagAttribute tag = UIEditorForm.GetExtendedTag(value);

            using (UISimpleTypeEditorForm form = new UISimpleTypeEditorForm(context?.PropertyDescriptor?.DisplayName ?? "Text", Convert.ToString(value), tag))
                return ShowDialog(provider, form) == DialogResult.OK ? form.Value : value;
        }

        /// <summary>
        /// Shows the form through the grid's editor service when there is one.
        /// </summary>
        internal static DialogResult ShowDialog(IServiceProvider provider, Form form)
        {
            IWindowsFormsEditorService service = provider?.GetService(typeof(IWindowsFormsEditorService)) as IWindowsFormsEditorService;

            return service != null ? service.ShowDialog(form) : form.ShowDialog();
        }
    }

    /// <summary>
    /// The text dialog of <see cref="UISimpleTypeEditor"/>.
    /// </summary>
    internal class UISimpleTypeEditorForm : UIEditorForm
    {
        public UISimpleTypeEditorForm(string caption, string text, ExtendedTagAttribute tag)
            : base(caption, text, tag)
        {
            if (!GetOption<bool>("HtmlEnabled"))
                return;

            if (GetOption<bool>("ShowFormatTools"))
            {
                toolStrip.Items.Add(new ToolStripSeparator());
                AddTagButton("B", "Bold", "<b>", "</b>");
                AddTagButton("I", "Italic", "<i>", "</i>");
                AddTagButton("U", "Underline", "<u>", "</u>");
            }

            if (GetOption<bool>("ShowAlignmentTools"))
            {
                toolStrip.Items.Add(new ToolStripSeparator());
                foreach (string alignment in new[] { "left", "center", "right" })
                    AddTagButton(alignment, "Align " + alignment, "<div style=\"text-align:" + alignment + "\">", "</div>");
            }

            if (GetOption<bool>("ShowFontTools"))
            {
                toolStrip.Items.Add(new ToolStripSeparator());
                toolStrip.Items.Add("Font...", null, (sender, args) =>
                                                     {
                                                         using (FontDialog dialog = new FontDialog())
                                                             if (dialog.ShowDialog(this) == DialogResult.OK)
                                                                 WrapSelection(string.Format("<span style=\"font-family:'{0}';font-size:{1}pt\">", dialog.Font.Name, dialog.Font.SizeInPoints), "</span>");
                                                     });
            }
        }

        private void AddTagButton(string text, string toolTip, string before, string after)
        {
            ToolStripItem button = toolStrip.Items.Add(text, null, (sender, args) => WrapSelection(before, after));
            button.ToolTipText = toolTip;
        }
    }
}
