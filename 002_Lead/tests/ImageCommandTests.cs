/*
 * Drives image commands on documents opened from small GDI+ pictures, through LeadManager and the
 * example window's menus, then checks pixels, sizes and annotation bounds. Commands that open a
 * modal dialog run inside Answer. Its timer fires in the dialog's message loop, fills the dialog
 * in and presses OK, so the test doesn't block. Region, floater and crop steps reach the viewer's
 * protected mouse handlers by reflection through Drag.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using LeadExample;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.WinForms;
using Xunit;

namespace Lead.Tests
{
    /// <summary>
    /// Flip/rotate with annotations, geometric commands, region, floater and crop, and effects,
    /// the contrast dialog and tint through LeadManager and the example window's menus.
    /// </summary>
    public class ImageCommandTests : ExampleWindowTests
    {

        /// <summary>Opens a w x h picture, white with what draw paints on it, as a document.</summary>
        RasterImage Open(int w, int h, Action<Graphics> draw)
        {
            // A fresh name for each call, since one test may open several pictures.
            string file = Path.Combine(_dir, Guid.NewGuid().ToString("N") + ".png");
            using (Bitmap bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    draw(g);
                }
                bmp.Save(file, ImageFormat.Png);
            }
            _manager.FileOpenRecentDocument(file);
            // The viewer's image of the document just opened, the one the commands below change.
            return _manager.ActiveAnnotationsControl.Viewer.Image;
        }

        /// <summary>
        /// Runs the action; the first dialog it opens (the progress dialog aside) is set up by answer
        /// and closed with its OK button.
        /// </summary>
        static void Answer(Action action, Action<Form> answer)
        {
            // A Windows Forms timer ticks on the UI thread, so it still runs while action sits in
            // the dialog's modal loop.
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += delegate
            {
                // The progress dialog is passed over; the first other modal, visible form is the
                // one answered.
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f.Visible && !(f is MainDemo.CommandProgressDialog));
                if (dialog == null)
                    return;
                // Stopped before answering, so a later tick can't answer the same dialog again.
                timer.Stop();
                answer(dialog);
                // First throws if the dialog has no OK button.
                All(dialog).OfType<Button>().First(b => b.DialogResult == DialogResult.OK).PerformClick();
            };
            timer.Start();
            action();
            // Stopped again for an action that opened no dialog.
            timer.Stop();
        }

        /// <summary>
        /// Every descendant control, each parent before its children.
        /// </summary>
        static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control d in All(c))
                    yield return d;
            }
        }

        static ToolStripMenuItem MenuItem(MainWindow window, string text)
        {
            // Searches only the drop-down items one level under the top menus, by exact text.
            return window.MainMenuStrip.Items.Cast<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripMenuItem>()).First(i => i.Text == text);
        }

        /// <summary>
        /// GetPixelColor takes row then column, hence y before x.
        /// </summary>
        static Color Pixel(RasterImage image, int x, int y) { return image.GetPixelColor(y, x).ToGdiPlusColor(); }

        [Fact]
        public void Effects_ContrastThroughItsPreviewDialog_ThenTint()
        {
            RasterImage image = Open(40, 30, g => { g.FillRectangle(new SolidBrush(Color.FromArgb(100, 140, 200)), 0, 0, 20, 30); });
            RasterImage preview = null;
            Answer(() => _manager.Effect("Contrast"), dialog =>
            {
                All(dialog).OfType<NumericUpDown>().Single().Value = 50;     // shown as 50, the command gets 500
                preview = All(dialog).OfType<MainDemo.ImagePreviewCtrl>().Last().Image;
            });
            // contrast 500 doubles each channel's distance from 128: the preview showed it, the image has it
            Assert.Equal(Color.FromArgb(255, 72, 152, 255), Pixel(preview, 5, 5));
            Assert.Equal(Color.FromArgb(255, 72, 152, 255), Pixel(image, 5, 5));
            // The white half stays white: 128 + 2 × 127 = 382 clamps to 255.
            Assert.Equal(Color.FromArgb(255, 255, 255, 255), Pixel(image, 30, 5));

            // tint: the brightest channel times the colour
            Assert.True(_manager.forceColor(Color.FromArgb(255, 128, 0)));
            // The brightest channel of (72, 152, 255) is 255, so the pixel takes the colour whole.
            Assert.Equal(Color.FromArgb(255, 255, 128, 0), Pixel(image, 5, 5));

            // an 8-bit image (after GrayScale, 8 bits by default) is made 24-bit to take the colour
            Answer(() => _manager.Effect("GrayScale"), dialog => { });
            // GrayScale runs through Answer because it opens a dialog, which is closed here
            // unchanged.
            Assert.Equal(8, image.BitsPerPixel);
            Assert.True(_manager.forceColor(Color.FromArgb(0, 0, 255)));
            Assert.Equal(24, image.BitsPerPixel);
            Assert.Equal(Color.FromArgb(255, 0, 0, 152), Pixel(image, 30, 5));     // grey 152 of (255, 128, 0)
        }

        [Fact]
        public void ContrastDialog_WithoutAnImage_ShowsAndGivesTheChosenValue()
        {
            // The dialog needs the manager's resource manager, a private field read by reflection.
            object resources = typeof(Lead.LeadManager).GetField("_resourceManager", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_manager);
            using (MainDemo.ContrastDialog dialog = new MainDemo.ContrastDialog(null, (System.Resources.ResourceManager)resources))
            {
                Answer(() => dialog.ShowDialog(), d => All(d).OfType<NumericUpDown>().Single().Value = 30);
                // The 30 chosen in the box comes back as 300, ten times what is shown.
                Assert.Equal(300, dialog.Contrast);
            }
        }

        [Fact]
        public void FlipAndRotate_TurnTheAnnotationsWithTheImage()
        {
            RasterImage image = Open(40, 30, g => g.FillRectangle(Brushes.Red, 5, 10, 20, 4));
            AnnRectangleObject mark = new AnnRectangleObject { Bounds = new AnnRectangle(5, 10, 20, 4) };
            _manager.ActiveAnnotationsControl.Automation.Container.Objects.Add(mark);

            // Turning 90 degrees swaps the sides to 30 x 40. The mark at (5, 10, 20, 4) becomes
            // (30 - 14, 5, 4, 20) = (16, 5, 4, 20), and the red pixels move with it.
            _manager.Rotate("90");
            image = _manager.ActiveAnnotationsControl.Viewer.Image;
            Assert.Equal(new Size(30, 40), new Size(image.Width, image.Height));
            RectangleF r = mark.BoundingRectangle.ToRectangleF();
            Assert.Equal(new RectangleF(16, 5, 4, 20), r);
            Assert.Equal(Color.Red.ToArgb(), Pixel(image, 17, 6).ToArgb());

            // Flip takes the localized menu text as its argument. Flipping a width of 30 moves x
            // 16 of width 4 to 30 - 20 = 10.
            _manager.Flip(_window.localizedString1("MainForm_btnViewFlipHorizontal"));
            image = _manager.ActiveAnnotationsControl.Viewer.Image;
            Assert.Equal(new RectangleF(10, 5, 4, 20), mark.BoundingRectangle.ToRectangleF());
            Assert.Equal(Color.Red.ToArgb(), Pixel(image, 11, 6).ToArgb());
            Assert.Equal(Color.White.ToArgb(), Pixel(image, 17, 6).ToArgb());
        }

        [Fact]
        public void Geometry_AutoTrimAndDeskewFromTheImageMenu()
        {
            RasterImage image = Open(60, 50, g => g.FillRectangle(Brushes.Blue, 12, 9, 30, 20));
            ToolStripMenuItem autoTrim = MenuItem(_window, "AutoTrim");
            // UpdateCommands refreshes the menu's Enabled states for the open document before the
            // check.
            _window.UpdateCommands();
            Assert.True(autoTrim.Enabled);
            Answer(autoTrim.PerformClick, dialog => { });
            // AutoTrim cuts the white margins down to the blue 30 x 20 rectangle.
            Assert.Equal(new Size(30, 20), new Size(image.Width, image.Height));

            // a dark line on a light page, 5 degrees off: deskew makes it level
            image = Open(200, 100, g => { g.RotateTransform(5); g.FillRectangle(Brushes.Black, 20, 30, 170, 3); });
            Answer(MenuItem(_window, "Deskew").PerformClick, dialog => { });
            // middleOfLine averages the rows of the dark pixels in one column. A 5 degree slope
            // over the 130 columns from 40 to 170 would be about 11 rows, so a difference within
            // one row means level.
            Func<int, double> middleOfLine = x => Enumerable.Range(0, image.Height).Where(y => Pixel(image, x, y).R < 128).Average();
            Assert.InRange(middleOfLine(170) - middleOfLine(40), -1, 1);
        }

        [Fact]
        public void Region_EllipseBecomesAFloaterThatEffectsCombineAndCropUse()
        {
            RasterImage image = Open(80, 60, g => g.FillRectangle(Brushes.Black, 0, 0, 80, 60));
            image.XResolution = image.YResolution = 144;
            RasterImageViewer viewer = _manager.ActiveAnnotationsControl.Viewer;
            _manager.Region("Ellipse");
            Drag(viewer, new Point(10, 10), new Point(50, 40));
            Assert.True(viewer.FloaterVisible);
            // The floater is the ellipse's bounding box dragged from (10, 10) to (50, 40): 40 x
            // 30.
            Assert.Equal(new Size(40, 30), new Size(viewer.FloaterImage.Width, viewer.FloaterImage.Height));

            _manager.Effect("Invert");                              // works on the floater only
            Assert.Equal(Color.Black.ToArgb(), Pixel(image, 30, 25).ToArgb());
            viewer.FloaterPosition = new Point(30, 20);             // the user drags it
            _manager.Region("None");                                // and drops it into the image
            Assert.Equal(Color.White.ToArgb(), Pixel(image, 50, 35).ToArgb());   // its middle
            Assert.Equal(Color.Black.ToArgb(), Pixel(image, 31, 21).ToArgb());   // its corner, outside the ellipse
            Assert.Null(viewer.FloaterImage);

            _manager.Region("Rectangle");
            Drag(viewer, new Point(5, 6), new Point(25, 16));
            _manager.Crop();
            image = viewer.Image;
            // The crop keeps the rectangle dragged from (5, 6) to (25, 16), 20 x 10, and the
            // region goes with it.
            Assert.Equal(new Size(20, 10), new Size(image.Width, image.Height));
            Assert.False(image.HasRegion);
        }

        /// <summary>A left-button drag on the viewer between two image points.</summary>
        static void Drag(RasterImageViewer viewer, Point from, Point to)
        {
            // The viewer's transform maps image points to control coordinates, so the drag lands
            // on the same image pixels whatever the zoom and scroll; results are rounded to whole
            // pixels.
            Transformer t = new Transformer(viewer.Transform);
            Func<Point, MouseEventArgs> at = p => { PointF c = t.PointToPhysical(p); return new MouseEventArgs(MouseButtons.Left, 1, (int)Math.Round(c.X), (int)Math.Round(c.Y), 0); };
            // Down at from, then move and up at to, in the order a drag raises them.
            foreach (var step in new[] { Tuple.Create("OnMouseDown", from), Tuple.Create("OnMouseMove", to), Tuple.Create("OnMouseUp", to) })
                typeof(Control).GetMethod(step.Item1, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(viewer, new object[] { at(step.Item2) });
        }
    }
}
