/*
 * Exercises object counting, camera frames and stills, the two galleries, the codec list and the
 * application folders through the example window and its LeadManager. Each test builds its own
 * input files in the per-test folder. Counting tests draw known shapes with GDI+, open them as
 * documents, run ObjectCounting and match its text annotations back to the shapes they label.
 * Gallery tests dock a ThumbGallery and a StitchGallery in panels on the window and drive drops,
 * mouse presses and menu picks through non-public members reached by reflection. The camera test
 * pushes StandInCamera frames through unmanaged memory that it frees itself.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Camera;
using DevComponents.DotNetBar;
using Insight;
using Lead.UI;
using LeadExample;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.WinForms;
using Xunit;

namespace Lead.Tests
{
    /// <summary>
    /// Camera live view and stills, the galleries, object counting, video codecs and the
    /// application environment, with the example window as the host.
    /// </summary>
    public class GalleryAndCountingTests : ExampleWindowTests
    {

        // Centres and radii of four black and three grey (160) dots on white, 400 x 300.
        static readonly int[,] Dots = { { 50, 50, 20 }, { 150, 60, 15 }, { 260, 50, 20 }, { 340, 120, 20 }, { 80, 200, 25 }, { 200, 180, 15 }, { 320, 240, 20 } };

        /// <summary>
        /// Writes the Dots table as a PNG in the test folder and returns its path. The first four
        /// rows are drawn black and the rest grey, so the count with default settings (4) differs
        /// from the count that also takes the grey dots (7).
        /// </summary>
        string MakeDots()
        {
            string file = Path.Combine(_dir, "dots.png");
            using (Bitmap bmp = new Bitmap(400, 300, PixelFormat.Format24bppRgb))
            using (Graphics g = Graphics.FromImage(bmp))
            using (Brush grey = new SolidBrush(Color.FromArgb(160, 160, 160)))
            {
                g.Clear(Color.White);
                // FillEllipse takes a bounding box, so each centre and radius become a square from
                // centre minus radius with a side of twice the radius; the first row, (50, 50,
                // 20), fills the box at (30, 30) of 40 x 40.
                for (int i = 0; i < Dots.GetLength(0); i++)
                    g.FillEllipse(i < 4 ? Brushes.Black : grey, Dots[i, 0] - Dots[i, 2], Dots[i, 1] - Dots[i, 2], 2 * Dots[i, 2], 2 * Dots[i, 2]);
                bmp.Save(file, ImageFormat.Png);
            }
            return file;
        }

        /// <summary>
        /// Counts the dots of the image opened from file and checks that each "#n" label sits on
        /// its own dot; returns the count box's text.
        /// </summary>
        string CountAndCheckLabels(ObjectCounting counting, string file, int expected)
        {
            _manager.FileOpenRecentDocument(file);
            // countObjects works on the active document, which is why the file is opened first. It
            // adds one text annotation per object found, plus the count box.
            Assert.Equal(ObjectCounting.errorCode.NoError, counting.countObjects());
            List<AnnTextObject> texts = _manager.ActiveAnnotationsControl.Automation.Container.Objects.OfType<AnnTextObject>().ToList();
            // One label per object plus the count box, which is the last text object and the value
            // returned.
            Assert.Equal(expected + 1, texts.Count);
            HashSet<int> dotsLabelled = new HashSet<int>();
            for (int n = 1; n <= expected; n++)
            {
                // Single fails the test if a label is missing or repeated.
                AnnRectangle b = texts.Single(t => t.Text == "#" + n).Bounds;
                float x = b.X + b.Width / 2, y = b.Y + b.Height / 2;
                // The label's centre must fall inside the square around exactly one dot; Single
                // throws on none or on two. The set then rejects a dot labelled twice, so labels
                // and dots match one to one.
                int dot = Enumerable.Range(0, Dots.GetLength(0)).Single(i => Math.Abs(x - Dots[i, 0]) < Dots[i, 2] && Math.Abs(y - Dots[i, 1]) < Dots[i, 2]);
                Assert.True(dotsLabelled.Add(dot));
            }
            return texts.Last().Text;
        }

        [Fact]
        public void Counting_CountsAndLabelsTheDotsWithEachThresholdAndKeepsItsSettingsInAFile()
        {
            string file = MakeDots();
            // Default settings: only the four black dots are counted.
            Assert.Equal("Object count : 4", CountAndCheckLabels(new ObjectCounting(), file, 4));

            // These settings make the counter take the grey dots too. createNewImage puts the
            // result in a new document, checked below.
            ObjectCounting mono = new ObjectCounting(false, 0, 0, 0, 200, false);
            mono.countData.createNewImage = true;
            string settings = Path.Combine(_dir, "count.xml");
            Assert.True(mono.writeToFile(settings, mono.countData));
            ObjectCounting.TCounting read;
            // readFromFile fills a separate TCounting from the written file, so the count below
            // shows the settings survive the round trip.
            Assert.True(mono.readFromFile(settings, out read));
            Assert.Equal("Object count : 7", CountAndCheckLabels(new ObjectCounting(read), file, 7));
            // The result is a new bottom-left document, upright: the first dot is still top left.
            RasterImage result = _manager.ActiveAnnotationsControl.Viewer.Image;
            Assert.Equal(ImageSource.Count, _manager.ActiveAnnotationsControl.ImageSource);
            // GetPixelColor takes row then column, and the row is counted from the bottom here. So
            // Height - 1 - 50 = 249 reaches the centre row of the first dot at (50, 50), whose red
            // channel must still be 0.
            Assert.Equal(0, result.GetPixelColor(result.Height - 1 - Dots[0, 1], Dots[0, 0]).R);
        }

        [Fact]
        public void Counting_ExtraInfoShowsEachObjectsOrientation()
        {
            // A dot at (40, 40), then bars turned -30 and 60 degrees (rows grow downwards) and an
            // upright one, centred on x 100, 250 and 340 of row 150; each is the same turned half
            // round, so its centre is a whole pixel.
            string file = Path.Combine(_dir, "bars.png");
            using (Bitmap bmp = new Bitmap(400, 300, PixelFormat.Format24bppRgb))
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                // Each bar is traced in half-pixel steps along its length t (-60 to 60) and across
                // its width u (-8 to 8), turned by the bar's angle about (centre x, 150). The half
                // steps leave no holes once coordinates are rounded. With rows growing downwards,
                // the -30 bar rises to the right and the 60 bar falls steeply to the right.
                for (double t = -60; t <= 60; t += 0.5)
                    for (double u = -8; u <= 8; u += 0.5)
                        foreach (int[] bar in new[] { new[] { 100, -30 }, new[] { 250, 60 } })
                        {
                            double a = bar[1] * Math.PI / 180;
                            bmp.SetPixel(bar[0] + (int)Math.Round(t * Math.Cos(a) - u * Math.Sin(a)), 150 + (int)Math.Round(t * Math.Sin(a) + u * Math.Cos(a)), Color.Black);
                        }
                // The upright bar: 15 wide and 81 tall from (333, 110), so its centre is (340,
                // 150).
                g.FillRectangle(Brushes.Black, 333, 110, 15, 81);
                // A filled disc of radius 12 about (40, 40), kept where x² + y² ≤ 144.
                for (int x = -12; x <= 12; x++)
                    for (int y = -12; y <= 12; y++)
                        if (x * x + y * y <= 144)
                            bmp.SetPixel(40 + x, 40 + y, Color.Black);
                bmp.Save(file, ImageFormat.Png);
            }
            _manager.FileOpenRecentDocument(file);
            ObjectCounting counting = new ObjectCounting();
            counting.countData.showExtraInfo = true;
            Assert.Equal(ObjectCounting.errorCode.NoError, counting.countObjects());
            // The '#' labels are sorted by centre x so they line up with the shapes left to right:
            // disc, -30 bar, 60 bar, upright bar. The regex takes the number between 'D[' and the
            // closing quote and bracket.
            double[] degrees = _manager.ActiveAnnotationsControl.Automation.Container.Objects.OfType<AnnTextObject>()
                .Where(t => t.Text.StartsWith("#")).OrderBy(t => t.Bounds.X + t.Bounds.Width / 2)
                .Select(t => double.Parse(System.Text.RegularExpressions.Regex.Match(t.Text, @"D\[(.*)'\]").Groups[1].Value)).ToArray();
            Assert.Equal(4, degrees.Length);
            Assert.Equal(0, degrees[0]);
            Assert.InRange(degrees[1], -31, -29);
            Assert.InRange(degrees[2], 59, 61);
            // The upright bar reads as -90 exactly, and the disc as exactly 0.
            Assert.Equal(-90, degrees[3]);
        }

        [Fact]
        public void Counting_WithNoDocumentOpen_AnswersImageProblem()
        {
            // With no document open there is no image to count, and countObjects answers
            // ImageProblem instead of throwing.
            Assert.Equal(ObjectCounting.errorCode.ImageProblem, new ObjectCounting().countObjects());
        }

        [Fact]
        public void Camera_LiveViewShowsEachFrameAndAStillKeepsItsPixelsDpiAndExtraInfo()
        {
            const int w = 64, h = 48;
            // The unmanaged frame is sized from StandInCamera's row stride, and the same length is
            // read back from the images below.
            int length = StandInCamera.Stride(w, 24) * h;
            IntPtr frame = Marshal.AllocHGlobal(length);
            try
            {
                StandInCamera camera = new StandInCamera(null);
                ExtraInfo info = new ExtraInfo { Model = camera.Name };
                RasterImage live = _manager.prepareLiveAnnotationForm(w, h, 24, 150, "Live", info);
                byte[] first = null;
                // Two frames in a row. Each shown image must equal the bytes just grabbed and
                // differ from the previous frame, so a view stuck on its first frame fails; on the
                // first pass the comparison is with null.
                for (int i = 0; i < 2; i++)
                {
                    camera.GrabFrame(w, h, 24, frame);
                    // The size passed is the unpadded 64 x 48 x 3 = 9216 bytes.
                    _manager.updateCameraAnnotationForm((uint)(w * h * 3), frame);
                    byte[] shown = new byte[length];
                    live.GetRowColumn(0, 0, shown, 0, length);
                    byte[] grabbed = new byte[length];
                    Marshal.Copy(frame, grabbed, 0, length);
                    Assert.Equal(grabbed, shown);
                    Assert.NotEqual(first, shown);
                    first = shown;
                }

                camera.GrabFrame(w, h, 24, frame);
                // createStillAnnotationForm returns 0 on success and makes the still the active
                // document, which is why ActiveAnnotationsControl is read next.
                Assert.Equal(0, _manager.createStillAnnotationForm(w, h, "Still 1", 24, frame, 300, info, ImageSource.CameraStill, false));
                AnnotationsControl still = _manager.ActiveAnnotationsControl;
                byte[] expected = new byte[length], pixels = new byte[length];
                Marshal.Copy(frame, expected, 0, length);
                still.Viewer.Image.GetRowColumn(0, 0, pixels, 0, length);
                Assert.Equal(expected, pixels);
                Assert.Equal(300, still.Viewer.Image.XResolution);
                Assert.Equal(camera.Name, still.ExtraInfo.Model);
                Assert.Equal(ImageSource.CameraStill, still.ImageSource);
            }
            finally
            {
                // The frame came from AllocHGlobal, so it is freed here whether or not an
                // assertion failed.
                Marshal.FreeHGlobal(frame);
            }
        }

        /// <summary>
        /// Drops a file name on a gallery the way a drag from the other gallery ends.
        /// </summary>
        static void Drop(PanelDockContainer gallery, string file)
        {
            // The file name travels as Unicode text. OnDragDrop is protected, so it is called by
            // reflection on the browser, which is the panel's first child.
            DragEventArgs e = new DragEventArgs(new DataObject(DataFormats.UnicodeText, file), 0, 0, 0, DragDropEffects.All, DragDropEffects.None);
            typeof(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(gallery.Controls[0], new object[] { e });
        }

        [Fact]
        public void Galleries_DragMoveTakesTheSidecarsAndTheCameraInfoIsRead()
        {
            string a = Directory.CreateDirectory(Path.Combine(_dir, "a")).FullName, b = Directory.CreateDirectory(Path.Combine(_dir, "b")).FullName;
            // shot.png gets both sidecars a move has to carry: the .ann beside it and the
            // .png.cam.xml camera info.
            File.Copy(MakeDots(), Path.Combine(a, "shot.png"));
            File.WriteAllText(Path.Combine(a, "shot.ann"), "<annotations/>");
            File.WriteAllText(Path.Combine(a, "shot.png.cam.xml"), "<CameraInfo><CameraName>cam</CameraName><CameraId>7</CameraId><SettingsTag>gain 2</SettingsTag></CameraInfo>");
            PanelDockContainer thumbPanel = new PanelDockContainer(), stitchPanel = new PanelDockContainer();
            ThumbGallery thumbs = new ThumbGallery().InitBrowserControls(false, new DockContainerItem()).Dock(thumbPanel);
            StitchGallery stitch = new StitchGallery().InitBrowserControls(false, new DockContainerItem()).Dock(stitchPanel);
            thumbs.LoadImages(a, 64);
            stitch.LoadImages(b, 64);
            _window.Controls.Add(thumbPanel);
            _window.Controls.Add(stitchPanel);

            // Dropping a's file on the stitch gallery moves it and its sidecars into b and leaves
            // a empty; the browser then lists the file at its new path.
            Drop(stitchPanel, Path.Combine(a, "shot.png"));
            Assert.Empty(Directory.GetFiles(a));
            Assert.Equal(new[] { "shot.ann", "shot.png", "shot.png.cam.xml" }, Directory.GetFiles(b).Select(Path.GetFileName).OrderBy(n => n));
            Assert.Equal(Path.Combine(b, "shot.png"), ((RasterThumbnailBrowser)stitchPanel.Controls[0]).Items.Single().FileName);

            // Dropping it back on the thumbnail gallery returns all three files to a, where the
            // camera info is then read.
            Drop(thumbPanel, Path.Combine(b, "shot.png"));
            Assert.Empty(Directory.GetFiles(b));
            string name, tag;
            uint id;
            // readCameraInfo parses the sidecar's name, id and settings tag; for a file without a
            // sidecar it returns false.
            Assert.True(_manager.readCameraInfo(Path.Combine(a, "shot.png"), out name, out id, out tag));
            Assert.Equal("cam|7|gain 2", name + "|" + id + "|" + tag);
            Assert.True(File.Exists(Path.Combine(a, "shot.ann")));
            Assert.False(_manager.readCameraInfo(Path.Combine(a, "other.png"), out name, out id, out tag));
        }

        /// <summary>
        /// Raises the mouse event on (OnMouseDown, OnMouseMove) of control at p.
        /// </summary>
        static void Mouse(Control control, string on, MouseButtons button, Point p)
        {
            // Clicks is 1 and the wheel delta 0; the method name picks the event.
            typeof(Control).GetMethod(on, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { new MouseEventArgs(button, 1, p.X, p.Y, 0) });
        }

        /// <summary>
        /// Centre of an item's rectangle in the list's own coordinates, halved with integer
        /// division.
        /// </summary>
        static Point Centre(RasterImageList list, int item)
        {
            Rectangle r = list.GetItemRectangle(list.Items[item]);
            return new Point(r.X + r.Width / 2, r.Y + r.Height / 2);
        }

        /// <summary>
        /// The right-click menu's items, at any depth, of the gallery's browser.
        /// </summary>
        static List<BaseItem> MenuItems(Control browser)
        {
            // The browser carries exactly one ButtonX, whose sub-items form the menu; Single
            // throws otherwise.
            List<BaseItem> items = new List<BaseItem>(browser.Controls.OfType<ButtonX>().Single().SubItems);
            // items.Count is read again on each pass, so sub-items appended here are visited in
            // turn and every level is flattened breadth first.
            for (int i = 0; i < items.Count; i++)
                items.AddRange(items[i].SubItems);
            return items;
        }

        /// <summary>
        /// Picks an item of the open menu.
        /// </summary>
        static void Pick(BaseItem item)
        {
            ((ToolStripItem)typeof(BaseItem).GetField("strip", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(item)).PerformClick();
        }

        [Fact]
        public void ThumbGallery_FilterReloadsAndTheMenuActsOnThePressedThumbnailOrTheSelection()
        {
            string dots = MakeDots(), dir = Directory.CreateDirectory(Path.Combine(_dir, "g")).FullName;
            foreach (string name in new[] { "a.png", "b.png", "c.png" })
                File.Copy(dots, Path.Combine(dir, name));
            // Only a.png has camera info, so Copy settings has something to take from the pressed
            // file.
            File.WriteAllText(Path.Combine(dir, "a.png.cam.xml"), "<CameraInfo><CameraName>cam</CameraName><CameraId>0</CameraId><SettingsTag>gain 2</SettingsTag></CameraInfo>");
            // A JPEG too, so the gallery shows four items until the PNG filter drops it.
            using (Bitmap bmp = new Bitmap(40, 30))
                bmp.Save(Path.Combine(dir, "d.jpg"), ImageFormat.Jpeg);
            PanelDockContainer panel = new PanelDockContainer { Size = new Size(400, 300) }, stitchPanel = new PanelDockContainer();
            ThumbGallery thumbs = new ThumbGallery().InitBrowserControls(false, new DockContainerItem()).Dock(panel);
            StitchGallery stitch = new StitchGallery().InitBrowserControls(false, new DockContainerItem()).Dock(stitchPanel);
            _window.Controls.Add(panel);
            RasterThumbnailBrowser browser = (RasterThumbnailBrowser)panel.Controls[0];
            thumbs.LoadImages(dir, 64);
            stitch.LoadImages(dir, 64);
            // Four images: the three PNGs and the JPEG; the camera-info file is not listed.
            Assert.Equal(4, browser.Items.Count);
            thumbs.SetBrowserFilter("*.png");
            stitch.SetBrowserFilter("*.png");
            Assert.Equal(new[] { "a.png", "b.png", "c.png" }, browser.Items.Select(i => i.Text));
            Assert.Equal(3, ((RasterThumbnailBrowser)stitchPanel.Controls[0]).Items.Count);

            // The save box holds the pressed file's name; Save is enabled only while it holds one.
            Mouse(browser, "OnMouseDown", MouseButtons.Right, Centre(browser, 0));
            List<BaseItem> menu = MenuItems(browser);
            TextBoxItem box = menu.OfType<TextBoxItem>().Single();
            BaseItem save = menu.Single(i => i.Text == "Save");
            // The box shows the file name without its extension.
            Assert.Equal("a", box.ControlText);
            Assert.True(save.Enabled);
            box.ControlText = "";
            Assert.False(save.Enabled);
            box.ControlText = "copy";
            Assert.True(save.Enabled);

            // The pointer crosses empty space on its way to the menu: the pressed file's settings
            // are still the ones taken.
            Mouse(browser, "OnMouseMove", MouseButtons.None, new Point(395, 295));
            // The move above ends at (395, 295), the empty corner of the 400 x 300 panel, before
            // the pick.
            Pick(menu.Single(i => i.Text.StartsWith("Copy settings")));

            // With two selected (as Ctrl+click leaves them), Delete deletes both.
            browser.Items[0].Selected = false;
            browser.Items[1].Selected = browser.Items[2].Selected = true;
            // RefreshSelection is non-public, so reflection runs it to apply the selection set
            // above, as a Ctrl+click would.
            typeof(RasterImageList).GetMethod("RefreshSelection", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(browser, new object[] { true });
            Mouse(browser, "OnMouseDown", MouseButtons.Right, Centre(browser, 1));
            BaseItem delete = MenuItems(browser).Single(i => i.Text.StartsWith("Delete"));
            // With more than one selected, the item reads "Delete selected".
            Assert.Equal("Delete selected", delete.Text);
            Pick(delete);
            // b.png and c.png are gone. a.png, its camera info and the JPEG, filtered out of view,
            // remain.
            Assert.Equal(new[] { "a.png", "a.png.cam.xml", "d.jpg" }, Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(n => n));
        }

        [Fact]
        public void Codecs_ListTheStandInFilesCodecsForTheBitDepth()
        {
            // Keeps the lines of the tab-separated list that don't start with '#' and whose second
            // column, a comma-separated list of bit depths, includes 24. Column 2 is the name,
            // column 4 the driver and column 0 the four-character code.
            string[] listed = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dpaviapi-codecs.txt"))
                .Where(l => !l.StartsWith("#") && l.Split('\t')[1].Split(',').Contains("24")).ToArray();
            List<ICCodec.INFO_T> codecs = ICCodec.refreshListCodec(640, 480, 24);
            // The codecs come back in the same order as the list's lines.
            Assert.Equal(listed.Select(l => l.Split('\t')[2]), codecs.Select(c => c.Name));
            Assert.Equal(listed.Select(l => l.Split('\t')[4]), codecs.Select(c => c.Driver));
            string fourcc = listed[0].Split('\t')[0];
            // The code packs its first character into the low byte: "ABCD" would give 0x44434241.
            Assert.Equal(fourcc[0] | fourcc[1] << 8 | fourcc[2] << 16 | fourcc[3] << 24, codecs[0].fccHandler);
            Assert.Equal(0, ICCodec.findIndexCodec((uint)codecs[0].fccHandler));
            // index numbers the codecs 0, 1, 2 and so on in list order.
            Assert.Equal(Enumerable.Range(0, codecs.Count), codecs.Select(c => c.index));
        }

        [Fact]
        public void Environment_CreatesItsFoldersUnderTheUsersDataAndCompactsPaths()
        {
            // Asking for the mail folder creates it under the user's application data and the
            // company name.
            string mail = ApplicationEnvironment.PathApplicationData(ApplicationEnvironment.dirMail, false);
            Assert.True(Directory.Exists(mail));
            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ApplicationEnvironment.Company, "Mail"), mail);
            string longPath = Path.Combine(_dir, "some", "deeper", "folder", "picture.jpg");
            string compact = ApplicationEnvironment.compactPath(longPath);
            // compactPath shortens to at most 22 characters, keeping the file name after a '/'.
            Assert.True(compact.Length <= 22, compact);
            Assert.EndsWith("/picture.jpg", compact);
            // compactPathExPadded pads a short path up to the width asked for, 30 here.
            Assert.Equal(30, ApplicationEnvironment.compactPathExPadded("/a/b.jpg", 30).Length);
        }
    }
}
