using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Telmevio.Controls.Telmevio.Controls
{
    /// <summary>
    /// Edits a file name in a property grid with an open-file dialog.
    /// </summary>
    public class UIFilenameEditor : UITypeEditor
    {
        /// <summary>
        /// The file dialog filter of the property: a FileDialog filter ("Text|*.txt"), or just
        /// patterns ("*.*"), which then name themselves.
        /// </summary>
        [AttributeUsage(AttributeTargets.Property)]
        public class FileDialogFilterAttribute : Attribute
        {
            /// <summary>
            /// Sets the filter.
            /// </summary>
            public FileDialogFilterAttribute(string filter)
            {
                Filter = filter;
            }

            /// <summary>
            /// The filter as given.
            /// </summary>
            public string Filter { get; }
        }

        /// <summary>
        /// Opens a dialog.
        /// </summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.Modal;
        }

        /// <summary>
        /// Shows the open-file dialog at the current file name; returns the chosen name, or the
        /// old value on cancel.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                FileDialogFilterAttribute attribute = context?.PropertyDescriptor?.Attributes[typeof(FileDialogFilterAttribute)] as FileDialogFilterAttribute;

                if (attribute != null)
                    dialog.Filter = attribute.Filter.Contains("|") ? attribute.Filter : attribute.Filter + "|" + attribute.Filter;

                dialog.FileName = Convert.ToString(value);
                dialog.CheckFileExists = false;

                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : value;
            }
        }
    }
}
