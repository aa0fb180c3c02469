/*
 * Drives the placeholder picker inside a shown form. The tests open its tree popup, double-click
 * category and placeholder rows, and check the text, caret, popup visibility and raised events.
 * They also exercise the lookup and category calls and the tree's virtual data binding. The Ui
 * helpers show forms, open popups, simulate clicks, and pump messages until a condition holds or a
 * timeout passes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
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
            Bitmap red = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(red))
                g.Clear(Color.Red);
            // Image index 0, passed with the first placeholder, refers to this red bitmap, so the
            // category row is expected to contain red pixels.
            editor.ImageList = new DevExpress.Utils.ImageCollection();
            editor.ImageList.Images.Add(red);
            editor.AddPlaceholder("Document", "Date", "2024-01-01", 0);
            editor.AddPlaceholder("Document", "Number", "4711");
            using (Form form = Ui.ShowForm(editor))
            {
                editor.Focus();
                editor.Text = "abcd";
                editor.SelectionStart = 2;
                TreeList tree = Ui.OpenPopup(editor);

                // The category shows its image, set before focus entered the editor.
                Rectangle category = tree.ViewInfo.RowsInfo[tree.GetNodeByVisibleIndex(0)].Bounds;
                // The tree is rendered off screen, and the middle scanline of the category row is
                // searched for any pure red pixel.
                using (Bitmap shot = new Bitmap(tree.Width, tree.Height))
                {
                    tree.DrawToBitmap(shot, new Rectangle(Point.Empty, tree.Size));
                    Assert.Contains(Enumerable.Range(category.Left, category.Width),
                                    x => shot.GetPixel(x, category.Top + category.Height / 2).ToArgb() == Color.Red.ToArgb());
                }

                // A double-click on a category only expands it: nothing is chosen and the popup stays open.
                Ui.DoubleClickRow(tree, 0);
                // Three visible nodes means the category plus its two placeholders.
                Assert.True(Ui.PumpUntil(() => tree.VisibleNodesCount == 3));
                Assert.True(editor.Properties.PopupControl.Visible);
                Assert.Equal("abcd", editor.Text);

                Ui.DoubleClickRow(tree, 1);
                Assert.True(Ui.PumpUntil(() => editor.Text != "abcd"));
                // The caret at 2 in abcd puts the six-character token between b and c, and the
                // caret ends right after it, at 2 + 6 = 8.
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
            // The same handler is subscribed twice, yet exactly one entry is expected, so a
            // repeated subscription must not produce a second report.
            editor.PlaceholderSelected += handler;
            editor.PlaceholderSelected += handler;
            using (Form form = Ui.ShowForm(strip))
            {
                // Hosted in the tool strip, the picker is expected to be 180 wide.
                Assert.Equal(180, editor.Width);
                TreeList tree = Ui.OpenPopup(editor);
                Ui.DoubleClickRow(tree, 0);
                Assert.True(Ui.PumpUntil(() => tree.VisibleNodesCount == 2));
                Ui.DoubleClickRow(tree, 1);
                Assert.True(Ui.PumpUntil(() => chosen.Count > 0));
                // Pumping for another 300 ms gives any late second event time to arrive, so Single
                // below would catch it.
                Ui.PumpUntil(() => false, 300);

                Assert.Equal("Recipient", chosen.Single().Name);
                Assert.Equal("", editor.Text);
            }
        }

        [Fact]
        public void FindPlaceholderSearchesAllCategoriesIgnoringCaseAndCategoriesAreRemovedAndAddedEmpty()
        {
            using (PlaceholderComboBox editor = new PlaceholderComboBox())
            {
                editor.AddPlaceholder("Document", "Date", "1");
                editor.AddPlaceholder("Mail", "date", "2");
                editor.AddPlaceholder("MAIL", "DATE", "3");

                // Categories and names match ignoring case. MAIL/DATE therefore duplicates
                // Mail/date, so its value 3 is never found and only one result comes back per
                // category.
                Assert.Equal(new[] { "1", "2" }, editor.FindPlaceholder("DaTe").Select(p => p.Value));
                editor.RemoveCategory("mail");
                Assert.Equal(new[] { "1" }, editor.FindPlaceholder("date").Select(p => p.Value));
                Assert.Empty(editor.FindPlaceholder("Number"));

                // A category added again starts empty and keeps the image index it is given.
                editor.Properties.AddCategory("Mail", 0);
                Assert.Equal(0, editor.Properties.GetCategory("mail").ImageIndex);
                // An empty name matches nothing, even though a category exists.
                Assert.Empty(editor.FindPlaceholder(""));
            }

            // A tree list asks for the roots with the collection itself as the node.
            PlaceholderInfoCollection roots = new PlaceholderInfoCollection { new PlaceholderInfo("Document", "", false, -1) };
            // VirtualTreeGetChildNodesInfo has no public constructor, so reflection builds one
            // with the collection as its node.
            VirtualTreeGetChildNodesInfo info = (VirtualTreeGetChildNodesInfo)Activator.CreateInstance(typeof(VirtualTreeGetChildNodesInfo),
                BindingFlags.Instance | BindingFlags.NonPublic, null, new object[] { roots }, null);
            ((TreeList.IVirtualTreeListData)roots).VirtualTreeGetChildNodes(info);
            Assert.Same(roots, info.Children);
        }
    }
}
