/*
 * Provides the shared test host and checks, through LeadManager, opening images as documents,
 * their facts, sidecar annotations, errors, live camera buffers and view modes. Each image is
 * drawn with GDI+, then its bytes are patched so the file records a chosen resolution, which the
 * opened document must report. Opens that may raise a message box run through MessageShownBy,
 * whose timer closes the box and returns its text, so a failure doesn't hang the run.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Lead.UI;
using LeadExample;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.WinForms;
using Xunit;

namespace Lead.Tests
{
    /// <summary>
    /// Each test's host: the example window, and a folder of its own for the files it makes.
    /// </summary>
    public abstract class ExampleWindowTests : IDisposable
    {
        /// <summary>
        /// A new folder per instance; xUnit builds one instance for each test, so tests don't share
        /// files.
        /// </summary>
        protected readonly string _dir = Path.Combine(Path.GetTempPath(), "leadtests-" + Guid.NewGuid().ToString("N"));
        protected readonly MainWindow _window;
        protected readonly LeadManager _manager;

        protected ExampleWindowTests()
        {
            Directory.CreateDirectory(_dir);
            _window = new MainWindow();
            _window.Show();
            _manager = _window.getLeadManager();
        }

        public void Dispose()
        {
            // The window goes first, then the folder with every file the test wrote.
            _window.Dispose();
            Directory.Delete(_dir, true);
        }
    }

    /// <summary>
    /// Opening an image as a document and its facts, view modes and live camera frames through
    /// LeadManager, with the example window as the host.
    /// </summary>
    public class LeadManagerTests : ExampleWindowTests
    {

        /// <summary>
        /// A w x h picture, red on the left half and blue on the right. GDI+ here writes no
        /// resolution of its own choosing, so the dpi is set in the file's header afterwards.
        /// </summary>
        string MakeImage(string name, ImageFormat format, int w, int h, int dpi)
        {
            string file = Path.Combine(_dir, name);
            MemoryStream ms = new MemoryStream();
            using (Bitmap bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb))
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.FillRectangle(Brushes.Red, 0, 0, w / 2, h);
                g.FillRectangle(Brushes.Blue, w / 2, 0, w - w / 2, h);
                bmp.Save(ms, format);
            }
            byte[] b = ms.ToArray();
            // Pixels per metre from dots per inch: 150 / 0.0254 rounds to 5906. JFIF instead
            // stores whole dpi, high byte first, from byte 13: after SOI, the APP0 marker and
            // length, "JFIF\0" and the version.
            int ppm = (int)Math.Round(dpi / 0.0254);
            if (format == ImageFormat.Bmp)          // BITMAPINFOHEADER pixels per metre
            {
                // The 14-byte file header plus 24 bytes into BITMAPINFOHEADER put horizontal
                // pixels per metre at 38 and vertical at 42.
                BitConverter.GetBytes(ppm).CopyTo(b, 38);
                BitConverter.GetBytes(ppm).CopyTo(b, 42);
            }
            else if (format == ImageFormat.Jpeg)    // JFIF APP0: units 1 = dpi, then X and Y density
                new byte[] { 1, (byte)(dpi >> 8), (byte)dpi, (byte)(dpi >> 8), (byte)dpi }.CopyTo(b, 13);
            else if (format == ImageFormat.Png)     // a pHYs chunk after IHDR
            {
                // pHYs holds 9 bytes: X and Y pixels per unit, big-endian, and unit 1 for metres.
                byte[] chunk = Concat(new byte[] { 0, 0, 0, 9 }, System.Text.Encoding.ASCII.GetBytes("pHYs"), BigEndian(ppm), BigEndian(ppm), new byte[] { 1 });
                // It goes at 33, after the 8-byte signature and the 25-byte IHDR chunk. Its CRC
                // covers type and data, 4 + 9 = 13 bytes from offset 4.
                b = Concat(b.Take(33).ToArray(), chunk, BigEndian((int)Crc32(chunk, 4, 13)), b.Skip(33).ToArray());
            }
            else                                    // TIFF: a new IFD that adds X/Y resolution and unit inch
            {
                // The added values go at the end, padded to an even offset for TIFF's word
                // alignment. BitConverter reads the first IFD's offset at 4 as a little-endian
                // file.
                int ifd = BitConverter.ToInt32(b, 4), rational = b.Length + b.Length % 2;
                // The first IFD's entries are copied as 12-byte blocks; offsets inside them still
                // point into the unchanged original bytes.
                var entries = Enumerable.Range(0, BitConverter.ToUInt16(b, ifd)).Select(i => b.Skip(ifd + 2 + 12 * i).Take(12).ToArray()).ToList();
                // XResolution and YResolution each point at the same RATIONAL, and ResolutionUnit
                // is SHORT 2, inch.
                entries.Add(Entry(282, 5, rational));
                entries.Add(Entry(283, 5, rational));
                entries.Add(Entry(296, 3, 2));
                // TIFF needs the entries in ascending tag order.
                entries.Sort((x, y) => BitConverter.ToUInt16(x, 0).CompareTo(BitConverter.ToUInt16(y, 0)));
                // Appended: padding, the rational dpi / 1, then the new IFD (count, entries, a
                // zero next-IFD offset), which starts 8 bytes after the rational.
                b = Concat(b, new byte[b.Length % 2], BitConverter.GetBytes(dpi), BitConverter.GetBytes(1),
                    BitConverter.GetBytes((short)entries.Count), Concat(entries.ToArray()), new byte[4]);
                // The header's first-IFD offset now points at the new IFD, so the old one is no
                // longer read.
                BitConverter.GetBytes(rational + 8).CopyTo(b, 4);
            }
            File.WriteAllBytes(file, b);
            return file;
        }

        /// <summary>
        /// One 12-byte TIFF entry with a count of 1: 16-bit tag and type, then the value. A SHORT
        /// value sits in the first two of the four little-endian bytes.
        /// </summary>
        static byte[] Entry(int tag, int type, int value)
        {
            return Concat(BitConverter.GetBytes((short)tag), BitConverter.GetBytes((short)type), BitConverter.GetBytes(1), BitConverter.GetBytes(value));
        }

        static byte[] Concat(params byte[][] parts) { return parts.SelectMany(p => p).ToArray(); }
        /// <summary>
        /// PNG stores its integers high byte first.
        /// </summary>
        static byte[] BigEndian(int v) { return new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v }; }

        /// <summary>
        /// The CRC-32 PNG uses: reflected polynomial 0xEDB88320, a start of all ones, bit by bit,
        /// with the result inverted.
        /// </summary>
        static uint Crc32(byte[] data, int start, int count)
        {
            uint crc = 0xFFFFFFFF;
            for (int i = start; i < start + count; i++)
            {
                crc ^= data[i];
                for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
            }
            return ~crc;
        }

        /// <summary>
        /// Runs the action and returns the text of the message box it shows (closing it), or null.
        /// </summary>
        static string MessageShownBy(Action action)
        {
            string text = null;
            // The timer ticks on the UI thread inside the message box's modal loop, where
            // Application.OpenForms is read.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                foreach (Form form in Application.OpenForms)
                {
                    // Only a modal form counts, which passes over the example window.
                    if (!form.Modal)
                        continue;
                    // A form with the non-public msgbox_text field gives that text; any other
                    // modal form gives its caption.
                    FieldInfo field = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    text = field != null ? (string)field.GetValue(form) : form.Text;
                    form.Close();
                    timer.Stop();
                    return;
                }
            };
            timer.Start();
            action();
            timer.Stop();
            // null when the action showed no modal form before returning.
            return text;
        }

        /// <summary>
        /// Opens a file the way the example does; an error box fails the test instead of hanging it.
        /// </summary>
        void Open(string file)
        {
            Assert.Null(MessageShownBy(() => _manager.FileOpenRecentDocument(file)));
        }

        [Fact]
        public void Open_ShowsEachFormatAsDocumentWithItsFacts()
        {
            // PNG opens as FileAll, and the others each as their own source.
            var cases = new[]
            {
                new { File = MakeImage("a.png", ImageFormat.Png, 64, 48, 150), Source = ImageSource.FileAll, Dpi = 150 },
                new { File = MakeImage("b.jpg", ImageFormat.Jpeg, 80, 60, 300), Source = ImageSource.FileJpg, Dpi = 300 },
                new { File = MakeImage("c.bmp", ImageFormat.Bmp, 33, 21, 72), Source = ImageSource.FileBmp, Dpi = 72 },
                new { File = MakeImage("d.tif", ImageFormat.Tiff, 120, 90, 200), Source = ImageSource.FileTif, Dpi = 200 },
            };
            int opened = 0;
            foreach (var c in cases)
            {
                Open(c.File);
                opened++;
                // Each open adds a document, and the new one is active and last in OpenControls.
                Assert.Equal(opened, _window.OpenControls.Count);
                AnnotationsControl doc = _manager.ActiveAnnotationsControl;
                Assert.Same(_window.OpenControls[opened - 1], doc);
                using (Bitmap bmp = new Bitmap(c.File))
                {
                    // Width and height are compared with what GDI+ reads from the same file.
                    Assert.Equal(bmp.Width, _manager.getWidth());
                    Assert.Equal(bmp.Height, _manager.getHeight());
                }
                Assert.Equal(c.Dpi, _manager.getDpi());
                Assert.Equal(c.File, _manager.getImageFileName());
                Assert.Equal(c.Source, doc.ImageSource);
                // the caption is the path shortened to 22 characters, ending in the file name
                Assert.True(doc.Text.Length <= 22 && doc.Text.EndsWith(Path.GetFileName(c.File)), doc.Text);
                // the pixels are the file's: red on the left, blue on the right
                RasterImage image = doc.getImage();
                // Sampled two pixels in from either edge on the middle row. Both stay inside each
                // colour's half even for odd widths: at 33, red covers 0 to 15 and x 30 is blue.
                Color left = image.GetPixelColor(image.Height / 2, 2).ToGdiPlusColor();
                Color right = image.GetPixelColor(image.Height / 2, image.Width - 3).ToGdiPlusColor();
                Assert.True(left.R > 200 && left.B < 60, c.File + " left " + left);
                Assert.True(right.B > 200 && right.R < 60, c.File + " right " + right);
                // the container covers the image, for annotations in pixels
                Assert.Equal(image.Width, (int)doc.Automation.Container.Bounds.Right);
            }
        }

        [Fact]
        public void Open_LoadsTheAnnotationsSavedBesideTheImage()
        {
            string file = MakeImage("e.png", ImageFormat.Png, 50, 40, 96);
            Open(file);
            AnnContainer container = _manager.ActiveAnnotationsControl.Automation.Container;
            AnnRectangleObject rect = new AnnRectangleObject();
            rect.Bounds = new AnnRectangle(5, 6, 20, 10);
            container.Objects.Add(rect);
            // Saved where the manager looks for it, the .ann beside the image.
            new AnnCodecs().Save(_manager.GetAnnotationsFileName(file), container, AnnCodecsFormat.Xml, 1, AnnCodecsSavePageMode.Overwrite);
            Assert.Equal(Path.Combine(_dir, "e.ann"), _manager.GetAnnotationsFileName(file));

            // Opening the same file again makes a new document whose container is filled from that
            // file.
            Open(file);
            AnnContainer reopened = _manager.ActiveAnnotationsControl.Automation.Container;
            Assert.NotSame(container, reopened);
            Assert.Single(reopened.Objects);
            Assert.Equal(20, ((AnnRectangleObject)reopened.Objects[0]).Bounds.Width);
        }

        [Fact]
        public void Open_MissingOrNonImageFile_ShowsTheErrorAndOpensNothing()
        {
            string missing = Path.Combine(_dir, "missing.png");
            string text = Path.Combine(_dir, "notes.png");
            File.WriteAllText(text, "not an image");
            foreach (string file in new[] { missing, text })
            {
                // A missing file and a text file named .png both end in a message box and leave no
                // document open.
                string message = MessageShownBy(() => _manager.FileOpenRecentDocument(file));
                Assert.False(string.IsNullOrEmpty(message), file);
                Assert.Empty(_window.OpenControls);
                Assert.Null(_manager.ActiveAnnotationsControl);
            }
        }

        [Fact]
        public void LiveFrame_WidthWithRowPadding_GoesInAndOutInTheBuffersUnpaddedRows()
        {
            const int w = 101, h = 10, length = w * h * 3, guard = 16;    // rows of 303 bytes; the image's are 304
            RasterImage live = _manager.prepareLiveAnnotationForm(w, h, 24, 150, "Live", new ExtraInfo());
            IntPtr frame = Marshal.AllocHGlobal(length + guard);
            try
            {
                // i % 251 gives bytes that change from row to row, so a row read at the wrong
                // offset doesn't match.
                byte[] sent = Enumerable.Range(0, length).Select(i => (byte)(i % 251)).ToArray();
                Marshal.Copy(sent, 0, frame, length);
                // The size is the unpadded 303 × 10 = 3030 bytes; each 303-byte row must land at
                // the start of a 304-byte image row.
                _manager.updateCameraAnnotationForm((uint)length, frame);
                byte[] row = new byte[w * 3];
                for (int y = 0; y < h; y++)
                {
                    live.GetRowColumn(y, 0, row, 0, row.Length);
                    Assert.Equal(sent.Skip(y * row.Length).Take(row.Length), row);
                }

                // The buffer and the 16 bytes after it are filled with 0xCD, so any write past
                // length shows.
                Marshal.Copy(Enumerable.Repeat((byte)0xCD, length + guard).ToArray(), 0, frame, length + guard);
                // getDataCameraAnnotationForm copies the image back out as unpadded rows of 303
                // bytes.
                Assert.True(_manager.getDataCameraAnnotationForm((uint)length, frame));
                byte[] read = new byte[length + guard];
                Marshal.Copy(frame, read, 0, read.Length);
                Assert.Equal(sent, read.Take(length));
                Assert.All(read.Skip(length), b => Assert.Equal(0xCD, b));   // nothing past the buffer
            }
            finally
            {
                Marshal.FreeHGlobal(frame);
            }
        }

        [Fact]
        public void View_SizeModesZoomAndInteractiveModes()
        {
            Open(MakeImage("v.png", ImageFormat.Png, 400, 300, 96));
            RasterImageViewer viewer = _manager.ActiveAnnotationsControl.Viewer;
            Assert.Equal(RasterPaintSizeMode.Fit, viewer.SizeMode);   // a new document opens fitted

            foreach (string mode in new[] { "Normal", "Fit", "FitAlways", "FitWidth", "Stretch" })
            {
                _manager.SizeMode(mode);
                Assert.Equal(mode, viewer.SizeMode.ToString());
                // Each size mode resets the zoom to 100.
                Assert.Equal(100, _manager.Zoom);
            }

            _manager.SizeMode("Normal");
            _manager.Zoom = -1;
            // -1 steps in from 100 to 120, and -2 steps back out to 100.
            Assert.Equal(120, _manager.Zoom);
            _manager.Zoom = -2;
            Assert.Equal(100, _manager.Zoom);
            _manager.Zoom = 250;
            Assert.Equal(250, _manager.Zoom);
            _manager.Zoom = 5000;                                   // clamped to the largest scale, 10.9f
            // 10.9 × 100 is 1090, with one point allowed for float rounding.
            Assert.InRange(_manager.Zoom, 1089, 1090);

            _manager.InteractiveMode("Pan");
            Assert.Equal(RasterViewerInteractiveMode.Pan, viewer.InteractiveMode);
            Assert.Equal(Cursors.Hand, viewer.Cursor);
            // CheckEnabled reports Pan as checked while it is the mode and unchecked after None.
            Assert.True(_manager.CheckEnabled("InteractiveModePan") == true);
            _manager.InteractiveMode("MagnifyGlass");
            Assert.Equal(RasterViewerInteractiveMode.MagnifyGlass, viewer.InteractiveMode);
            _manager.InteractiveMode("None");
            Assert.Equal(RasterViewerInteractiveMode.None, viewer.InteractiveMode);
            Assert.True(_manager.CheckEnabled("InteractiveModePan") == false);

            // the mode applies to documents opened later too
            _manager.InteractiveMode("Pan");
            Open(MakeImage("w.png", ImageFormat.Png, 20, 20, 96));
            // The new document's viewer starts in Pan, the mode chosen before it opened.
            Assert.Equal(RasterViewerInteractiveMode.Pan, _manager.ActiveAnnotationsControl.Viewer.InteractiveMode);
        }
    }
}
