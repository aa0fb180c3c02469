/*
 * Test helpers that drive WinForms and DevExpress controls on a live X display with real pointer
 * input. Click converts a client point to screen coordinates and runs xdotool, and PumpUntil then
 * runs Application.DoEvents every 20 ms so the form handles the events. OpenPopup and
 * DoubleClickRow build on Click to open a PlaceholderComboBox popup and act on a row of its tree.
 * ShowForm puts the controls on a visible form at a fixed screen position.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevExpress.XtraTreeList;
using Telmevio.Controls;

namespace Telmevio.Tests.Controls
{
    /// <summary>
    /// Drives forms under Xvfb with real pointer input (xdotool) and pumps messages until a condition holds.
    /// </summary>
    internal static class Ui
    {
        /// <summary>
        /// The condition is checked once per pass and once more after the loop, and that last
        /// result is returned, so a timeout gives false rather than an exception; with a condition
        /// of false it simply pumps for timeoutMs.
        /// </summary>
        public static bool PumpUntil(Func<bool> condition, int timeoutMs = 5000)
        {
            Stopwatch watch = Stopwatch.StartNew();
            while (!condition() && watch.ElapsedMilliseconds < timeoutMs)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            return condition();
        }

        public static void Click(Control control, Point clientPoint, int clicks = 1)
        {
            Point p = control.PointToScreen(clientPoint);
            // --sync makes xdotool wait until the pointer has arrived before clicking, and --delay
            // 80 spaces repeated clicks, so clicks = 2 is a double click; Click returns without
            // pumping, so the caller must pump before checking the result.
            using (Process xdotool = Process.Start(new ProcessStartInfo("xdotool",
                $"mousemove --sync {p.X} {p.Y} click --repeat {clicks} --delay 80 1") { UseShellExecute = false }))
                xdotool.WaitForExit();
        }

        /// <summary>
        /// Clicks the editor's drop-down button and returns the tree of the popup once it shows.
        /// </summary>
        public static TreeList OpenPopup(PlaceholderComboBox editor)
        {
            // Six pixels in from the right edge at half height is where the drop-down button is
            // hit, e.g. width 200 and height 20 give client point (194, 10).
            Click(editor, new Point(editor.Width - 6, editor.Height / 2));
            PumpUntil(() => editor.Properties.PopupControl.Visible);
            // Single throws unless the popup control holds exactly one direct TreeList child.
            TreeList tree = editor.Properties.PopupControl.Controls.OfType<TreeList>().Single();
            // Waiting until nodes are visible ensures that ViewInfo row bounds exist before
            // DoubleClickRow reads them.
            PumpUntil(() => tree.Visible && tree.VisibleNodesCount > 0);
            return tree;
        }

        public static void DoubleClickRow(TreeList tree, int visibleIndex)
        {
            // Row bounds from ViewInfo are in the tree's client coordinates, which is what Click
            // expects.
            Rectangle row = tree.ViewInfo.RowsInfo[tree.GetNodeByVisibleIndex(visibleIndex)].Bounds;
            Click(tree, new Point(row.X + 60, row.Y + row.Height / 2), 2);
        }

        public static Form ShowForm(params Control[] controls)
        {
            // Manual start position makes the form honour Location (40, 40), so the screen
            // coordinates of its controls are predictable.
            Form form = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(40, 40), Size = new Size(420, 320) };
            form.Controls.AddRange(controls);
            form.Show();
            // Pumping for 300 ms lets the new form lay out and paint before any pointer input is
            // sent.
            PumpUntil(() => false, 300);
            return form;
        }
    }
}
