using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraTreeList;
using Telmevio.Common;
using Telmevio.Controls;
using Xunit;

namespace Telmevio.Tests.Controls
{
    public class PlaceholderComboBoxTests
    {
        [Fact]
        public void PickingAPlaceholderInTheInternalEditorInsertsItsTokenAtTheCaret()
        {
            PlaceholderComboBox editor = new PlaceholderComboBox { Location = new Point(10, 10), Width = 300, UseInternalTexteditor = true };
            editor.AddPlaceholder("Document", "Date", "2024-01-01");
            editor.AddPlaceholder("Document", "Number", "4711");
            using (Form form = Ui.ShowForm(editor))
            {
                editor.Focus();
                editor.Text = "abcd";
                editor.SelectionStart = 2;
                TreeList tree = Ui.OpenPopup(editor);

                // A double-click on a category only expands it: nothing is chosen and the popup stays open.
                Ui.DoubleClickRow(tree, 0);
                Assert.True(Ui.PumpUntil(() => tree.VisibleNodesCount == 3));
                Assert.True(editor.Properties.PopupControl.Visible);
                Assert.Equal("abcd", editor.Text);

                Ui.DoubleClickRow(tree, 1);
                Assert.True(Ui.PumpUntil(() => editor.Text != "abcd"));
                Assert.Equal("ab{Date}cd", editor.Text);
                Assert.Equal(8, editor.SelectionStart);
                Assert.False(editor.Properties.PopupControl.Visible);
            }
        }

        [Fact]
        public void PickerHostedInAToolStripReportsTheChoiceOnceToTheCaller()
        {
            ToolStripPlaceholderComboBox item = new ToolStripPlaceholderComboBox();
            ToolStrip strip = new ToolStrip();
            strip.Items.Add(item);
            PlaceholderComboBox editor = item.ComboBoxTree;
            editor.AddPlaceholder("Mail", "Recipient", "someone@example.org");
            List<PlaceholderInfo> chosen = new List<PlaceholderInfo>();
            EventHandler<EventArgs<PlaceholderInfo>> handler = (s, e) => chosen.Add(e.Value);
            editor.PlaceholderSelected += handler;
            editor.PlaceholderSelected += handler;
            using (Form form = Ui.ShowForm(strip))
            {
                Assert.Equal(180, editor.Width);
                TreeList tree = Ui.OpenPopup(editor);
                Ui.DoubleClickRow(tree, 0);
                Assert.True(Ui.PumpUntil(() => tree.VisibleNodesCount == 2));
                Ui.DoubleClickRow(tree, 1);
                Assert.True(Ui.PumpUntil(() => chosen.Count > 0));
                Ui.PumpUntil(() => false, 300);

                Assert.Equal("Recipient", chosen.Single().Name);
                Assert.Equal("", editor.Text);
            }
        }

        [Fact]
        public void FindPlaceholderSearchesAllCategoriesIgnoringCaseAndRemoveCategoryDropsItsPlaceholders()
        {
            using (PlaceholderComboBox editor = new PlaceholderComboBox())
            {
                editor.AddPlaceholder("Document", "Date", "1");
                editor.AddPlaceholder("Mail", "date", "2");
                editor.AddPlaceholder("MAIL", "DATE", "3");

                Assert.Equal(new[] { "1", "2" }, editor.FindPlaceholder("DaTe").Select(p => p.Value));
                editor.RemoveCategory("mail");
                Assert.Equal(new[] { "1" }, editor.FindPlaceholder("date").Select(p => p.Value));
                Assert.Empty(editor.FindPlaceholder("Number"));
            }
        }
    }
}
