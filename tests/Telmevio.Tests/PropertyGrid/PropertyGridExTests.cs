/*
 * Drives a PropertyGridEx on a real, shown form. It checks that custom rows appear grouped by
 * category and are edited through their custom editor. It also checks that removing a category
 * updates both the shown rows and the lookups of the Item collection. ShownRows and EditorButton
 * are shared with UIEditorsTests: one maps each shown category to its rows, and the other finds
 * the button that opens the selected row's editor. Each test fills Item, then refreshes and shows
 * the form, and pumps messages with Application.DoEvents before reading the grid.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using Telmevio.Controls.Telmevio.Controls;
using Xunit;

namespace Telmevio.Tests.PropertyGrid
{
    public class PropertyGridExTests
    {
        /// <summary>
        /// Answers every edit with a fixed value, as a user closing an editor dialog would.
        /// </summary>
        private class FixedEditor : UITypeEditor
        {
            public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
            {
                // Modal makes the grid offer a "..." button for the row.
                return UITypeEditorEditStyle.Modal;
            }

            public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
            {
                // Ignores the current value, so a changed row value shows that the edit went
                // through this editor.
                return "{Other}";
            }
        }

        internal static Dictionary<string, GridItem[]> ShownRows(PropertyGridEx grid)
        {
            // The grid must have a selected item, which it gets only once it is shown and its
            // messages have been pumped.
            GridItem root = grid.SelectedGridItem;
            while (root.Parent != null)
                root = root.Parent;

            // Maps each category label to its rows; duplicate category labels would make
            // ToDictionary throw.
            return root.GridItems.Cast<GridItem>().ToDictionary(c => c.Label, c => c.GridItems.Cast<GridItem>().ToArray());
        }

        /// <summary>
        /// The grid's "..." button of the selected row; it opens the row's editor.
        /// </summary>
        internal static Button EditorButton(Control parent)
        {
            // Searches depth first and returns the first visible Button found, or null when there
            // is none.
            foreach (Control control in parent.Controls)
            {
                Button button = control as Button ?? EditorButton(control);
                if (button != null && button.Visible)
                    return button;
            }
            return null;
        }

        [Fact]
        public void CustomRowsAreShownByCategoryAndEditedThroughTheirEditor()
        {
            using (Form form = new Form())
            {
                PropertyGridEx grid = new PropertyGridEx { Dock = DockStyle.Fill };
                form.Controls.Add(grid);
                grid.ShowCustomProperties = true;
                grid.ToolbarVisible = false;
                grid.Item.Add("Name", "Subject", false, "Subject", "The name of the variable.", false);
                int index = grid.Item.Add(new CustomProperty { Name = "Datasource", Value = "Hello", Category = "Subject", Visible = true });
                // The index returned by Add addresses the row, which gets the fixed editor.
                grid.Item[index].CustomEditor = new FixedEditor();
                // This row is expected not to show, so the Hidden category is missing from the
                // grid below.
                grid.Item.Add(new CustomProperty("Hidden", "x", false, "Hidden", "", false));
                // This row is expected to show as read-only under Field: Document.
                grid.Item.Add("Database Name", "DOC_ID", true, "Field: Document");
                grid.Refresh();
                // Showing the form and pumping messages lets the grid build its rows before
                // ShownRows reads them.
                form.Show();
                Application.DoEvents();

                Dictionary<string, GridItem[]> shown = ShownRows(grid);
                Assert.Equal(new[] { "Field: Document", "Subject" }, shown.Keys.OrderBy(k => k));
                Assert.Equal(new[] { "Datasource", "Name" }, shown["Subject"].Select(r => r.Label).OrderBy(l => l));
                Assert.True(shown["Field: Document"][0].PropertyDescriptor.IsReadOnly);

                PropertyValueChangedEventArgs changed = null;
                grid.PropertyValueChanged += (sender, args) => changed = args;
                grid.SelectedGridItem = shown["Subject"].First(r => r.Label == "Datasource");
                Application.DoEvents();
                // PerformClick runs the editor synchronously, and FixedEditor returns at once, so
                // there is no dialog to close.
                EditorButton(grid).PerformClick();
                Application.DoEvents();

                Assert.Equal("{Other}", grid.Item[index].Value);
                // The event names the row under its category, which shows the change came through
                // the grid.
                Assert.Equal("Subject", changed.ChangedItem.Parent.Label);
                Assert.Equal("Datasource", changed.ChangedItem.Label);
            }
        }

        [Fact]
        public void RemovingACategoryTakesItsRowsOutOfTheGridAndTheLookups()
        {
            using (Form form = new Form())
            {
                PropertyGridEx grid = new PropertyGridEx { Dock = DockStyle.Fill };
                form.Controls.Add(grid);
                grid.ShowCustomProperties = true;
                foreach (string variable in new[] { "Subject", "Body", "To" })
                {
                    // Rows go in as Subject Name 0, Subject Datasource 1, Body Name 2, Body
                    // Datasource 3, To Name 4 and To Datasource 5.
                    grid.Item.Add("Name", variable, false, variable, "", false);
                    grid.Item.Add("Datasource", variable + " text", false, variable, "", false);
                }
                form.Show();
                grid.Refresh();

                // Categories come back in the order their first rows were added.
                Assert.Equal(new List<string> { "Subject", "Body", "To" }, grid.Item.GetCategories());
                Assert.Equal(3, grid.Item.IndexOf("Body", "Datasource"));
                Assert.Equal(-1, grid.Item.IndexOf("Body", "Type"));
                Assert.Equal("Body text", grid.Item.GetPropertiesByCategory("Body")["Datasource"].Value);

                grid.Item.RemoveByCategory("Body");
                grid.Refresh();
                Application.DoEvents();

                Assert.Equal(new List<string> { "Subject", "To" }, grid.Item.GetCategories());
                Assert.Equal(new[] { "Subject", "To" }, ShownRows(grid).Keys.OrderBy(k => k));
                // With Body's two rows gone, To's Datasource moves from index 5 to 3.
                Assert.Equal(3, grid.Item.IndexOf("To", "Datasource"));
            }
        }
    }
}
