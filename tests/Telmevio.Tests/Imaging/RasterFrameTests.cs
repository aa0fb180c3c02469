/*
 * Puts a PictureEdit and a PropertyGridControl on a shown form, attaches a ResizeableFrame to
 * both, and drags it with xdotool so the frame's mouse handling runs as it would for a user. The
 * assertions check the rectangle after a move and a corner-node resize, the grid's selection, the
 * Move event and painting. Zoom scaling is then checked with values that were set while zoomed.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using DevExpress.XtraEditors;
using DevExpress.XtraVerticalGrid;
using Telmevio.Imaging;
using Telmevio.Tests.Controls;
using Xunit;

namespace Telmevio.Tests.Imaging
{
    /// <summary>
    /// The ResizeableFrame drawn over a PictureEdit, driven by real pointer input under Xvfb.
    /// </summary>
    public class RasterFrameTests
    {
        private static void Drag(PictureEdit picture, Point from, Point to)
        {
            Point a = picture.PointToScreen(from), b = picture.PointToScreen(to);
            // Separate mousedown, mousemove and mouseup events make a drag, and --sync waits for
            // the pointer to arrive before each button event.
            using (var xdotool = Process.Start(new ProcessStartInfo("xdotool",
                $"mousemove --sync {a.X} {a.Y} mousedown 1 mousemove --sync {b.X} {b.Y} mouseup 1") { UseShellExecute = false }))
                xdotool.WaitForExit();
            // Pumping for 300 ms lets the frame handle the drag before the caller asserts.
            Ui.PumpUntil(() => false, 300);
        }

        [Fact]
        public void ResizeableFrame_MovesAndResizesByANode_ReportsMoves_Zooms_AndPaintsItself()
        {
            var picture = new PictureEdit { Location = new Point(0, 0), Size = new Size(300, 250), BackColor = Color.White };
            var grid = new PropertyGridControl { Location = new Point(300, 0), Size = new Size(100, 250) };
            var form = Ui.ShowForm(picture, grid);
            try
            {
                var frame = new ResizeableFrame(new Rectangle(50, 50, 100, 60)) { ShowNodes = true };
                frame.SetPictureBox(picture);
                frame.SetPropertyGrid(grid);
                var moves = new List<Rectangle>();
                frame.Move += (s, e) => moves.Add(e.Value);

                // (80, 70) lies inside the frame (50..150, 50..110); moving it by (20, 20) shifts
                // the frame to (70, 70) and keeps its 100×60 size.
                Drag(picture, new Point(80, 70), new Point(100, 90));
                Assert.Equal(new Rectangle(70, 70, 100, 60), frame.Rectangle);
                Assert.Same(frame, grid.SelectedObject);
                Assert.Equal(frame.Rectangle, moves.Last());

                // The right-bottom node sits on the frame's corner.
                Drag(picture, new Point(170, 130), new Point(190, 150));
                Assert.Equal(new Rectangle(70, 70, 120, 80), frame.Rectangle);

                using (var bitmap = new Bitmap(picture.Width, picture.Height))
                {
                    picture.DrawToBitmap(bitmap, new Rectangle(Point.Empty, picture.Size));
                    // (20, 20) lies outside the frame (70..190, 70..150) and stays white, while
                    // (120, 110) inside it is not white.
                    Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(20, 20).ToArgb());
                    Assert.NotEqual(Color.White.ToArgb(), bitmap.GetPixel(120, 110).ToArgb());
                }

                frame.ZoomFactor = 2;
                // Zoom 2 doubles location and size, while UnzoomedRectangle keeps the zoom-1
                // values.
                Assert.Equal(new Rectangle(140, 140, 240, 160), frame.Rectangle);
                Assert.Equal(new Rectangle(70, 70, 120, 80), frame.UnzoomedRectangle);

                // Location and size typed into the property grid (zoomed) survive the next zoom.
                frame.Location = new Point(120, 140);
                frame.Size = new Size(200, 160);
                frame.ZoomFactor = 1;
                // Returning to zoom 1 halves the values set at zoom 2: (120, 140) becomes (60, 70)
                // and 200×160 becomes 100×80.
                Assert.Equal(new Rectangle(60, 70, 100, 80), frame.Rectangle);
                // The frame is disposed while its picture and grid still exist, before the form is
                // disposed.
                frame.Dispose();
            }
            finally
            {
                form.Dispose();
            }
        }
    }
}
