/*
 * Opens the simple text editor and the SQL query editor through the "..." button of a
 * PropertyGridEx and works their modal dialogs from a timer. It checks that a picked placeholder
 * is added to the value as {name}, and that options attached to the value shape the dialog. The
 * options reach the editors as an ExtendedTagAttribute added to the edited object with
 * TypeDescriptor.AddAttributes. EditThroughGrid builds a one-row grid and returns the row's value
 * after OpenEditor has run. OpenEditor's timer finds the modal dialog and hands it to the test's
 * action, where Picker, Pick and Ok find and operate the controls inside it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using Telmevio.Configuration;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Configuration.UIEditors;
using Telmevio.Controls;
using Telmevio.Controls.Telmevio.Controls;
using Xunit;

namespace Telmevio.Tests.PropertyGrid
{
    public class UIEditorsTests
    {
        /// <summary>
        /// Three placeholders in two categories; Other is the group the SQL test removes.
        /// </summary>
        private static readonly List<Placeholder> Placeholders = new List<Placeholder>
                                                                 {
                                                                     new Placeholder { Category = "File Cabinet Field", Name = "DW:COMPANY", Value = "" },
                                                                     new Placeholder { Category = "Other", Name = "Subject", Value = "" },
                                                                     new Placeholder { Category = "Other", Name = "Body", Value = "" }
                                                                 };

        /// <summary>
        /// Opens the row's editor through the grid's "..." button and lets <paramref name="drive"/>
        /// work the dialog once it shows; returns the row's value afterwards.
        /// </summary>
        private static object EditThroughGrid(object value, UITypeEditor editor, Action<Form> drive)
        {
            using (Form form = new Form())
            {
                PropertyGridEx grid = new PropertyGridEx { Dock = DockStyle.Fill };
                form.Controls.Add(grid);
                grid.ShowCustomProperties = true;
                int index = grid.Item.Add(new CustomProperty { Name = "Datasource", Value = value, Category = "Variable", Visible = true, CustomEditor = editor });
                grid.Refresh();
                form.Show();
                Application.DoEvents();
                // Selects the only row, so the "..." button shown belongs to it.
                grid.SelectedGridItem = PropertyGridExTests.ShownRows(grid)["Variable"][0];
                Application.DoEvents();
                OpenEditor(grid, drive);

                // Read after the dialog has closed, because OpenEditor returns only then.
                return grid.Item[index].Value;
            }
        }

        /// <summary>
        /// Opens the selected row's editor through the grid's "..." button and lets <paramref name="drive"/>
        /// work the dialog once it shows.
        /// </summary>
        internal static void OpenEditor(PropertyGridEx grid, Action<Form> drive)
        {
            // A Windows Forms timer ticks on the UI thread, also inside the modal dialog's message
            // loop, so drive can work the dialog's controls directly.
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (sender, args) =>
                          {
                              // Ticks before the dialog appears find no modal form and wait for
                              // the next tick.
                              Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                              if (dialog == null)
                                  return;
                              // Stopped before drive runs, so the dialog is driven only once even
                              // if drive pumps messages.
                              timer.Stop();
                              drive(dialog);
                          };
            timer.Start();
            // Blocks until the dialog closes, so drive must close it, for example through Ok, or
            // the test hangs.
            PropertyGridExTests.EditorButton(grid).PerformClick();
            timer.Dispose();
        }

        /// <summary>
        /// Yields every descendant depth first, each control before its children.
        /// </summary>
        private static IEnumerable<Control> All(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                yield return control;
                foreach (Control child in All(control))
                    yield return child;
            }
        }

        internal static PlaceholderComboBox Picker(Form dialog)
        {
            // Exactly one placeholder combo must exist across all tool strips; Single throws
            // otherwise.
            return All(dialog).OfType<ToolStrip>().SelectMany(s => s.Items.OfType<ToolStripPlaceholderComboBox>()).Single().ComboBoxTree;
        }

        internal static void Pick(PlaceholderComboBox picker, string name)
        {
            // Requires exactly one placeholder with that name and reports it as selected, as a
            // pick in the tree would.
            picker.OnPlaceholderSelected(picker.FindPlaceholder(name).Single());
        }

        internal static void Ok(Form dialog)
        {
            // The dialog must have exactly one button whose DialogResult is OK.
            All(dialog).OfType<Button>().Single(b => b.DialogResult == DialogResult.OK).PerformClick();
        }

        [Fact]
        public void SimpleEditorPutsThePickedPlaceholderIntoTheText()
        {
            string value = "Dear customer of ";
            // Attaches the editor options to this string object, where the editor finds them
            // through TypeDescriptor.
            TypeDescriptor.AddAttributes(value, new Attribute[]
                                                {
                                                    new ExtendedTagAttribute
                                                    {
                                                        Placeholders = Placeholders,
                                                        UIEditorPropertyValues = new Dictionary<string, object>
                                                                                 {
                                                                                     { "HtmlEnabled", true },
                                                                                     { "ShowFormatTools", true },
                                                                                     { "ShowAlignmentTools", false },
                                                                                     { "ShowFontTools", false },
                                                                                     { "ControlPlaceholderName", "Body" }
                                                                                 }
                                                    }
                                                });
            // Both start with values the assertions reject, so the test fails if drive never ran.
            string[] tools = null;
            bool offersItself = true;

            object result = EditThroughGrid(value, new UISimpleTypeEditor(), dialog =>
            {
                PlaceholderComboBox picker = Picker(dialog);
                // Body is named as the control's own placeholder, so the picker is expected not to
                // offer it.
                offersItself = picker.FindPlaceholder("Body").Length > 0;
                tools = All(dialog).OfType<ToolStrip>().Single().Items.OfType<ToolStripButton>().Select(b => b.Text).ToArray();
                Pick(picker, "DW:COMPANY");
                Ok(dialog);
            });

            // The picked placeholder lands after the existing text as {DW:COMPANY}.
            Assert.Equal("Dear customer of {DW:COMPANY}", result);
            Assert.False(offersItself);
            Assert.Equal(new[] { "B", "I", "U" }, tools);
        }

        [Fact]
        public void SqlEditorGivesASqlTypeWithTheChosenDatabaseTypeAndPickedPlaceholder()
        {
            SqlType value = new SqlType { ConnectionString = "Server=db", DatabaseType = "SqlServer", Query = "SELECT Name FROM Customer WHERE Id = " };
            TypeDescriptor.AddAttributes(value, new Attribute[]
                                                {
                                                    new ExtendedTagAttribute
                                                    {
                                                        Placeholders = Placeholders,
                                                        UIEditorPropertyValues = new Dictionary<string, object>
                                                                                 {
                                                                                     { "RemovePlaceholderGroups", "Other" },
                                                                                     { "ControlPlaceholderName", "Customer" }
                                                                                 }
                                                    }
                                                });
            // RemovePlaceholderGroups drops the Other group, so Subject is expected not to be
            // offered.
            bool offersOther = true;

            object result = EditThroughGrid(value, new UISqlQueryEditor(), dialog =>
            {
                PlaceholderComboBox picker = Picker(dialog);
                offersOther = picker.FindPlaceholder("Subject").Length > 0;
                // The database type combo is found as the only combo that lists MySql.
                ComboBox databaseType = All(dialog).OfType<ComboBox>().Single(c => c.Items.Contains("MySql"));
                databaseType.SelectedItem = "MySql";
                Pick(picker, "DW:COMPANY");
                Ok(dialog);
            });

            // The editor must return a SqlType that keeps the old connection string next to the
            // new database type and query.
            SqlType sql = Assert.IsType<SqlType>(result);
            Assert.Equal("MySql", sql.DatabaseType);
            Assert.Equal("Server=db", sql.ConnectionString);
            Assert.Equal("SELECT Name FROM Customer WHERE Id = {DW:COMPANY}", sql.Query);
            Assert.False(offersOther);
        }
    }
}
