using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using Telmevio.Configuration.SettingTypes;

namespace Telmevio.Configuration.UIEditors
{
    /// <summary>
    /// Edits a <see cref="SqlType"/> in a dialog: database type, connection string, and the query
    /// with a placeholder picker. The placeholders come from the <see cref="ExtendedTagAttribute"/>
    /// attached to the edited value; RemovePlaceholderGroups leaves categories out.
    /// </summary>
    public class UISqlQueryEditor : UITypeEditor
    {
        /// <summary>
        /// Opens a dialog.
        /// </summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.Modal;
        }

        /// <summary>
        /// Shows the dialog; returns a new <see cref="SqlType"/> on OK, else the old value.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            SqlType sql = value as SqlType ?? new SqlType();

            using (UISqlQueryEditorForm form = new UISqlQueryEditorForm(context?.PropertyDescriptor?.DisplayName ?? "SQL query", sql, UIEditorForm.GetExtendedTag(value)))
                return UISimpleTypeEditor.ShowDialog(provider, form) == DialogResult.OK ? form.SqlValue : value;
        }
    }

    /// <summary>
    /// The query dialog of <see cref="UISqlQueryEditor"/>.
    /// </summary>
    internal class UISqlQueryEditorForm : UIEditorForm
    {
        private readonly ComboBox comboDatabaseType = new ComboBox();
        private readonly TextBox txtConnectionString = new TextBox();

        public UISqlQueryEditorForm(string caption, SqlType sql, ExtendedTagAttribute tag)
            : base(caption, sql.Query, tag)
        {
            panelTop.Height = 62;
            panelTop.Controls.Add(new Label { Text = "Database type:", Location = new Point(8, 10), AutoSize = true });
            panelTop.Controls.Add(new Label { Text = "Connection string:", Location = new Point(8, 38), AutoSize = true });
            comboDatabaseType.DropDownStyle = ComboBoxStyle.DropDownList;
            comboDatabaseType.Location = new Point(130, 6);
            comboDatabaseType.Width = 200;
            comboDatabaseType.Items.AddRange(DatabaseTypes);
            comboDatabaseType.SelectedIndex = comboDatabaseType.FindStringExact(sql.DatabaseType);
            txtConnectionString.Location = new Point(130, 34);
            txtConnectionString.Width = 380;
            txtConnectionString.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtConnectionString.Text = sql.ConnectionString;
            panelTop.Controls.Add(comboDatabaseType);
            panelTop.Controls.Add(txtConnectionString);
        }

        /// <summary>
        /// The names the engine reads back as Telmevio.Database.DatabaseType.
        /// </summary>
        private static readonly object[] DatabaseTypes = { "SqlServer", "MySql", "OleDb", "Odbc" };

        /// <summary>
        /// The edited query as a new object.
        /// </summary>
        public SqlType SqlValue
        {
            get
            {
                return new SqlType
                       {
                           DatabaseType = (string)comboDatabaseType.SelectedItem,
                           ConnectionString = txtConnectionString.Text,
                           Query = Value
                       };
            }
        }
    }
}
