/*
 * Docks a thumbnail gallery and a stitch gallery in a collapsible panel to the left of the
 * document tabs, drives a camera through a timer that feeds frames to the live annotation form,
 * and keeps the object-counting settings. Frames are grabbed into one unmanaged buffer that is
 * allocated on the first grab and reused for live view and stills. Counting settings live in
 * _countSettings: each menu action builds an ObjectCounting from them and, where it can change
 * them, reads its countData back. invokeAddTextObject is the route by which the counting thread
 * adds its results to the active document on the UI thread. A codec list and an About box complete
 * the Tools menu.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

using Camera;
using DevComponents.DotNetBar;
using Insight;
using Lead;
using Lead.UI;
using Leadtools.Annotations;

namespace LeadExample
{
    /// <summary>
    /// The host's galleries, camera, object counting and codec list: the thumbnail and stitch
    /// galleries docked on the left, a stand-in camera for live view and stills, and the items
    /// that run counting and list the video codecs.
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// Every grab is 640 x 480 at 24 bits per pixel, which the live tick passes as 640 * 480 *
        /// 24 / 8 = 921600 bytes.
        /// </summary>
        const int FrameWidth = 640, FrameHeight = 480, FrameBits = 24;

        readonly SplitContainer _split = new SplitContainer();
        ThumbGallery _thumbGallery;
        StitchGallery _stitchGallery;
        ToolStripMenuItem _openSelected;
        ToolStripMenuItem _liveView;
        StandInCamera _camera;
        readonly Timer _liveTimer = new Timer();
        /// <summary>
        /// Zero until the first GrabFrame; from then on it holds the shared frame buffer.
        /// </summary>
        IntPtr _frame = IntPtr.Zero;
        /// <summary>
        /// Counts stills for their captions; it only ever increases.
        /// </summary>
        int _stills;
        /// <summary>
        /// Starts from a new ObjectCounting's default countData and is replaced by the threshold
        /// dialog or by a loaded file.
        /// </summary>
        ObjectCounting.TCounting _countSettings = new ObjectCounting().countData;

        void InitGalleryCameraCount()
        {
            // _tabs is taken out of the form and moved into the right-hand panel, so the
            // constructor must add it to Controls before this runs.
            Controls.Remove(_tabs);
            _split.Dock = DockStyle.Fill;
            // A fixed Panel1 keeps the gallery width when the window is resized; the panel stays
            // collapsed until a gallery is shown.
            _split.FixedPanel = FixedPanel.Panel1;
            _split.Panel1Collapsed = true;
            _split.Panel2.Controls.Add(_tabs);
            SplitContainer galleries = new SplitContainer();
            galleries.Dock = DockStyle.Fill;
            galleries.Orientation = Orientation.Horizontal;
            _split.Panel1.Controls.Add(galleries);
            Controls.Add(_split);
            // Putting the split at the front of the z-order makes it docked last, so it fills the
            // space the menu and status strip leave instead of sitting under them.
            _split.BringToFront();
            _split.SplitterDistance = 300;

            // DockItem gives the dock item for InitBrowserControls and, through the out parameter,
            // the panel the gallery docks into; this host switches off extended focus and
            // exposure.
            _thumbGallery = new ThumbGallery().InitBrowserControls(true, DockItem(galleries.Panel1, out PanelDockContainer thumbPanel)).Dock(thumbPanel)
                .setAllowExtendedFocus(false).setAllowExtendedExposure(false);
            _stitchGallery = new StitchGallery().InitBrowserControls(true, DockItem(galleries.Panel2, out PanelDockContainer stitchPanel)).Dock(stitchPanel);

            ToolStripMenuItem gallery = Menu("Gallery");
            Item(gallery, "Thumbnail gallery...", null, delegate { _split.Panel1Collapsed = false; _thumbGallery.setBrowserDirectory(); });
            Item(gallery, "Stitch gallery...", null, delegate { _split.Panel1Collapsed = false; _stitchGallery.setBrowserDirectory(); });
            Item(gallery, "Open selected", null, delegate { _thumbGallery.openSelected(); });
            // Item does not return the item it creates, so the item is taken by position: index 2
            // is "Open selected", the third item added above. It stays disabled until
            // canOpenGalleryFile enables it.
            _openSelected = (ToolStripMenuItem)gallery.DropDownItems[2];
            _openSelected.Enabled = false;

            ToolStripMenuItem camera = Menu("Camera");
            Item(camera, "Live view", null, ToggleLiveView);
            Item(camera, "Take still", null, TakeStill);
            // Index 0 is "Live view", whose check mark shows that the timer runs.
            _liveView = (ToolStripMenuItem)camera.DropDownItems[0];
            _liveTimer.Interval = 100;
            // Every 100 ms a new frame is grabbed and handed, with its byte size, to the live
            // annotation form.
            _liveTimer.Tick += delegate { GrabFrame(); _manager.updateCameraAnnotationForm((uint)(FrameWidth * FrameHeight * FrameBits / 8), _frame); };

            ToolStripMenuItem tools = Menu("Tools");
            // The counting runs on its own thread and sends its labels back through
            // invokeAddTextObject.
            Item(tools, "Count objects", null, delegate { new ObjectCounting(_countSettings).countObjectsThreaded(); });
            Item(tools, "Count threshold...", null, CountThreshold);
            Item(tools, "Load count settings...", null, LoadCountSettings);
            Item(tools, "Save count settings...", null, SaveCountSettings);
            Item(tools, "Video codecs", null, ShowCodecs);
            Item(tools, "About", null, ShowAbout);
        }

        /// <summary>
        /// A dock window in parent: its title (the gallery's folder or load progress) is the
        /// group's caption.
        /// </summary>
        static DockContainerItem DockItem(Control parent, out PanelDockContainer panel)
        {
            GroupBox group = new GroupBox();
            group.Dock = DockStyle.Fill;
            panel = new PanelDockContainer();
            panel.Dock = DockStyle.Fill;
            group.Controls.Add(panel);
            parent.Controls.Add(group);
            DockContainerItem item = new DockContainerItem();
            item.Control = group;
            return item;
        }

        /// <summary>
        /// Docks both galleries, on thumbFolder and stitchFolder.
        /// </summary>
        public void ShowGalleries(string thumbFolder, string stitchFolder)
        {
            // Expands the gallery panel before both galleries load their folders.
            _split.Panel1Collapsed = false;
            _thumbGallery.setBrowserDirectory(thumbFolder);
            _stitchGallery.setBrowserDirectory(stitchFolder);
        }

        #region Camera

        void GrabFrame()
        {
            // The camera is made on first use from the LEAD_CAMERA_IMAGE environment variable, so
            // any caller of _camera must call GrabFrame first.
            if (_camera == null)
                _camera = new StandInCamera(Environment.GetEnvironmentVariable("LEAD_CAMERA_IMAGE"));
            if (_frame == IntPtr.Zero)
                _frame = Marshal.AllocHGlobal(StandInCamera.Stride(FrameWidth, FrameBits) * FrameHeight);
            _camera.GrabFrame(FrameWidth, FrameHeight, FrameBits, _frame);
        }

        ExtraInfo CameraExtraInfo()
        {
            // Make and Model are both set to the camera's name.
            ExtraInfo info = createStillExtraInfo();
            info.Make = info.Model = _camera.Name;
            return info;
        }

        void ToggleLiveView()
        {
            // A second click closes the live document instead of opening another one.
            if (_manager.hasLiveAnnotationForm())
            {
                CloseImageBySourceType(ImageSource.CameraLive);
                return;
            }
            // Grabbing first makes sure _camera and _frame exist for Dpi and the extra info below.
            GrabFrame();
            if (_manager.prepareLiveAnnotationForm(FrameWidth, FrameHeight, FrameBits, _camera.Dpi, "Live", CameraExtraInfo()) == null)
                return;
            _liveView.Checked = true;
            _liveTimer.Start();
        }

        void TakeStill()
        {
            GrabFrame();
            // Captions run "Still 1", "Still 2" and so on for the lifetime of the window.
            _stills++;
            _manager.createStillAnnotationForm(FrameWidth, FrameHeight, "Still " + _stills, FrameBits, _frame, _camera.Dpi, CameraExtraInfo(), ImageSource.CameraStill, false);
        }

        public void LiveWindowIsClosing()
        {
            // Stops the frame feed and clears the check mark before the live form is invalidated.
            _liveTimer.Stop();
            _liveView.Checked = false;
            _manager.invalidateLiveAnnotationForm();
        }

        public void doneImageAcquisition(ImageSource imgSrc)
        {
            _status.Text = imgSrc + ": " + _tabs.SelectedTab.Text;
        }

        /// <summary>
        /// Returns 0 until the first frame has been grabbed.
        /// </summary>
        public uint connectedCameraId() { return _camera == null ? 0 : _camera.Id; }

        #endregion

        #region Counting and codecs

        void CountThreshold()
        {
            ObjectCounting counting = new ObjectCounting(_countSettings);
            counting.countThresholdDialog();
            // countData is read back after the dialog, so whatever the dialog leaves there becomes
            // the current settings.
            _countSettings = counting.countData;
        }

        void LoadCountSettings()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = "Count settings (*.xml)|*.xml";
                ObjectCounting.TCounting settings;
                // The file is read only after OK, and the settings are replaced only when
                // readFromFile reports success.
                if (dlg.ShowDialog(this) == DialogResult.OK && new ObjectCounting().readFromFile(dlg.FileName, out settings))
                    _countSettings = settings;
            }
        }

        void SaveCountSettings()
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Filter = "Count settings (*.xml)|*.xml";
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    new ObjectCounting().writeToFile(dlg.FileName, _countSettings);
            }
        }

        /// <summary>
        /// Adds a text object centred on (x, y) of the active document: a bordered one fills the
        /// width x height box (the count box), the others fit their text (the count labels).
        /// Called from the counting thread.
        /// </summary>
        public void invokeAddTextObject(int x, int y, int width, int height, bool border, string textString, Color brush)
        {
            // Invoke blocks the counting thread until the object has been added on the UI thread.
            Invoke((MethodInvoker)delegate
            {
                AnnotationsControl doc = _manager.ActiveAnnotationsControl;
                // With no active document the label is dropped.
                if (doc == null)
                    return;
                AnnFont font = getFont();
                SizeF size;
                using (Bitmap bmp = new Bitmap(1, 1))
                using (Graphics g = Graphics.FromImage(bmp))
                using (Font gdiFont = new Font(font.FamilyName, font.Size.Value * doc.Viewer.Image.YResolution / 72f, GraphicsUnit.Pixel))
                    size = g.MeasureString(textString, gdiFont);
                // A bordered box keeps the full size; a label gets its text size plus 4 px, capped
                // by the box, so 50 px of text in a 200 px box gives 54 px.
                float w = border ? width : Math.Min(width, size.Width + 4), h = border ? height : Math.Min(height, size.Height + 4);
                AnnTextObject text = new AnnTextObject();
                // Subtracting half the size centres the object on (x, y).
                text.Bounds = new AnnRectangle(x - w / 2, y - h / 2, w, h, AnnUnit.Pixel);
                text.Text = textString;
                text.Font = font;
                text.TextColor = getForeColor();
                text.Pen = border ? new AnnPen(getForeColor(), new AnnLength(1)) : null;
                // A fully transparent brush colour means no fill at all.
                text.Brush = brush.A == 0 ? null : new AnnSolidBrush(brush);
                doc.Automation.Container.Objects.Add(text);
                // Repaints the viewer so the new object shows at once.
                doc.Viewer.Invalidate();
            });
        }

        void ShowCodecs()
        {
            StringBuilder text = new StringBuilder();
            foreach (ICCodec.INFO_T codec in ICCodec.refreshListCodec(FrameWidth, FrameHeight, FrameBits))
                text.AppendFormat("{0}  {1} - {2} ({3})\n", FourCC(codec.fccHandler), codec.Name, codec.Description, codec.Driver);
            // An empty codec list is reported as "No video codecs." instead of an empty box.
            MessageBox.Show(this, text.Length == 0 ? "No video codecs." : text.ToString(), "Video codecs");
        }

        /// <summary>
        /// Reads the four bytes low byte first, so 0x44434241 gives "ABCD".
        /// </summary>
        static string FourCC(int fcc)
        {
            return new string(new[] { (char)(fcc & 0xff), (char)((fcc >> 8) & 0xff), (char)((fcc >> 16) & 0xff), (char)((fcc >> 24) & 0xff) });
        }

        void ShowAbout()
        {
            // The mail folder path is compacted to 30 characters so the box stays narrow.
            MessageBox.Show(this, string.Format("{0} {1}\nBuilt {2}\nData: {3}\nMail: {4}", ApplicationEnvironment.applicationName,
                ApplicationEnvironment.Version(), ApplicationEnvironment.BuildDate(), ApplicationEnvironment.PathApplicationData("", false),
                ApplicationEnvironment.compactPathEx(ApplicationEnvironment.PathApplicationData(ApplicationEnvironment.dirMail, false), 30)), "About");
        }

        #endregion
    }
}
