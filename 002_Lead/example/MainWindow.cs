/*
 * Hosts the library's documents in tabs and builds a menu from string tables, where each item
 * calls a LeadManager command with its text and carries a state name in its Tag. UpdateCommands
 * walks the whole menu tree and asks CheckEnabled about every tagged item, so enabling and
 * checking follow the manager's state. Selecting a tab makes its AnnotationsControl the manager's
 * active document. The IMainWindow members are the callbacks the library uses: showing documents,
 * progress, strings, fonts and colours, closing by source and marshalling calls onto the UI
 * thread; several of them are empty for this host. DefaultStrings supplies the English text for
 * the string keys, and Main opens files and gallery folders given on the command line.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using Insight;
using Lead;
using Lead.UI;
using Leadtools;
using Leadtools.Annotations;

namespace LeadExample
{
    /// <summary>
    /// The host window the library expects: documents in tabs, a status bar with the pointer and
    /// progress, the English defaults of the localized strings, and a plain menu whose items call
    /// the library's commands by name. Galleries, camera and counting: MainWindow.Gallery.cs.
    /// </summary>
    public partial class MainWindow : Form, IMainWindow
    {
        /// <summary>
        /// Each mode is passed to SizeMode, and its state name is "SizeMode" followed by the mode.
        /// </summary>
        static readonly string[] SizeModes = { "Normal", "Fit", "FitAlways", "FitWidth", "Stretch" };
        static readonly string[] InteractiveModes = { "None", "Pan", "MagnifyGlass" };
        /// <summary>
        /// Every entry, "None" and "Cancel" included, is passed to Region as a region command.
        /// </summary>
        static readonly string[] Regions = { "Rectangle", "Ellipse", "Freehand", "None", "Cancel" };
        static readonly string[] Geometry = { "Trim", "AutoTrim", "Deskew", "FlipCustom", "RotateCustom", "Resize", "Shear" };
        /// <summary>
        /// Each name is passed to Effect, and its state name is the same name except "AntiAlias",
        /// which uses "AntiAliasE".
        /// </summary>
        static readonly string[] Effects = { "MotionBlur", "AntiAlias", "Average", "UnsharpMask", "Sharpen", "Invert", "GrayScale",
            "IntensityDetect", "Solarize", "Posterize", "Brightness", "Contrast", "Hue", "Saturation", "Gamma", "BalanceColors",
            "Halftone", "ColorResolution", "GrayScaleFactor", "Equalize", "StretchIntensity", "HistogramContrast", "Fill",
            "UniqueColors", "SwapColors", "NoiseMedian", "AddNoise", "NoiseMax", "NoiseMin", "RemapIntensity" };
        /// <summary>
        /// Each tool is passed to CurrentObject, and its state name is "CurrentObject" followed by
        /// the tool.
        /// </summary>
        static readonly string[] Tools = { "Select", "Pointer", "Line", "Rectangle", "Ellipse", "Polyline", "Polygon", "Curve",
            "ClosedCurve", "Freehand", "Text", "TextPointer", "Ruler", "PolyRuler", "Protractor", "P3Circle", "TwoP3Circle",
            "PointLine", "TwoLine" };
        /// <summary>
        /// Called by reflection, so each name must be a single public parameterless method of
        /// LeadManager; its state name is the name itself.
        /// </summary>
        static readonly string[] Edits = { "Undo", "Redo", "Cut", "Copy", "Paste", "Delete", "SelectAll", "SelectNone" };

        readonly LeadManager _manager;
        readonly DefaultStrings _strings = new DefaultStrings();
        readonly TabControl _tabs = new TabControl();
        readonly MenuStrip _menu = new MenuStrip();
        readonly ToolStripStatusLabel _status = new ToolStripStatusLabel();
        readonly ToolStripProgressBar _progress = new ToolStripProgressBar();
        /// <summary>
        /// Starts at My Pictures; setDefaultImageDirectory changes it, and open, save and realize
        /// dialogs start there.
        /// </summary>
        string _defaultFolder = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);

        public MainWindow()
        {
            Text = "Lead example";
            Size = new Size(1000, 750);
            // Must come before the menus, because method groups such as _manager.Print bind to
            // this instance when each item is built.
            _manager = new LeadManager(this);

            _tabs.Dock = DockStyle.Fill;
            // Controls[0] is the AnnotationsControl that Show put on the page; with no tab
            // selected the manager gets null. Commands are refreshed after every switch.
            _tabs.SelectedIndexChanged += delegate { _manager.SetActive(_tabs.SelectedTab == null ? null : (AnnotationsControl)_tabs.SelectedTab.Controls[0]); UpdateCommands(); };
            StatusStrip statusStrip = new StatusStrip();
            statusStrip.Items.Add(_status);
            statusStrip.Items.Add(_progress);

            ToolStripMenuItem file = Menu("File");
            Item(file, "Open...", "Open", OpenFiles);
            Item(file, "Paste as new image", "PasteNewImage", _manager.PasteNewImage);
            Item(file, "Save as...", "SaveAs", imageSaveAs);
            Item(file, "Print", "Print", _manager.Print);
            Item(file, "Print preview", "PrintPreview", _manager.PrintPreview);
            Item(file, "Image info", "Info", _manager.Info);
            AddSaveAndPrintItems(file);
            Item(file, "Close", null, CloseActive);
            ToolStripMenuItem view = Menu("View");
            foreach (string mode in SizeModes)
                Command(view, mode, "SizeMode" + mode, _manager.SizeMode);
            Item(view, "Zoom in", "Zoom", delegate { _manager.Zoom = -1; });
            Item(view, "Zoom out", "Zoom", delegate { _manager.Zoom = -2; });
            Item(view, "Zoom...", "Zoom", delegate { _manager.Zoom = -3; });
            foreach (string mode in InteractiveModes)
                Command(view, mode, "InteractiveMode" + mode, _manager.InteractiveMode);
            Item(view, "Pan window", null, ShowPanWindow);
            Item(view, "Paint properties", "PaintProperties", _manager.PaintProperties);
            Item(view, "Use DPI", "UseDpi", _manager.UseDpi);
            ToolStripMenuItem image = Menu("Image");
            Item(image, "Flip Horizontal", "Flip", delegate { _manager.Flip(localizedString1("MainForm_btnViewFlipHorizontal")); });
            Item(image, "Flip Vertical", "Flip", delegate { _manager.Flip("Flip Vertical"); });
            // Rotate receives the degrees as text, and all three share the state name "Rotate".
            foreach (string degrees in new[] { "90", "180", "270" })
                Command(image, degrees, "Rotate", _manager.Rotate);
            foreach (string name in Geometry)
                Command(image, name, "Resize", _manager.Resize);
            foreach (string name in Regions)
                Command(image, name, "Region" + name, _manager.Region);
            Item(image, "Crop", "Crop", _manager.Crop);
            ToolStripMenuItem effects = Menu("Effects");
            foreach (string name in Effects)
                Command(effects, name, name == "AntiAlias" ? "AntiAliasE" : name, _manager.Effect);
            Item(effects, "Tint...", "Fill", TintImage);
            ToolStripMenuItem ann = Menu("Annotations");
            Command(ann, "Design", "UserModeDesign", _manager.UserMode);
            Command(ann, "Run", "UserModeRun", _manager.UserMode);
            foreach (string tool in Tools)
                Command(ann, tool, "CurrentObject" + tool, _manager.CurrentObject);
            foreach (string name in Edits)
                Command(ann, name, name, delegate { typeof(LeadManager).GetMethod(name).Invoke(_manager, null); });
            Item(ann, "Realize", "Realize", _manager.Realize);
            Item(ann, "Properties", "Properties", _manager.Properties);
            AddAnnotationMenus(ann);

            // The menu is added last, so it docks first at the top; the status strip docks at the
            // bottom and the tabs fill the rest until InitGalleryCameraCount moves them into the
            // split.
            Controls.Add(_tabs);
            Controls.Add(statusStrip);
            Controls.Add(_menu);
            MainMenuStrip = _menu;
            InitGalleryCameraCount();
            // Runs once every item exists so the first states match CheckEnabled.
            UpdateCommands();
        }

        ToolStripMenuItem Menu(string text)
        {
            ToolStripMenuItem menu = new ToolStripMenuItem(text);
            _menu.Items.Add(menu);
            return menu;
        }

        /// <summary>
        /// A menu item; stateName is the name CheckEnabled answers for it.
        /// </summary>
        void Item(ToolStripMenuItem menu, string text, string stateName, Action action)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text);
            // A null state name leaves the item out of UpdateItems, so it stays enabled and
            // unchecked.
            item.Tag = stateName;
            item.Click += delegate { action(); };
            menu.DropDownItems.Add(item);
        }

        void Command(ToolStripMenuItem menu, string name, string stateName, Action<string> command)
        {
            // The item text doubles as the command's argument, so label and argument must be the
            // same string.
            Item(menu, name, stateName, delegate { command(name); });
        }

        void OpenFiles()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.InitialDirectory = _defaultFolder;
                dlg.Multiselect = true;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    foreach (string name in dlg.FileNames)
                        _manager.FileOpenRecentDocument(name);
            }
        }

        /// <summary>
        /// Closes the active document; it may ask to save its changes first.
        /// </summary>
        public void CloseActive()
        {
            TabPage page = _tabs.SelectedTab;
            // The tab is removed only when Close returns false; a true result leaves the document
            // open.
            if (page != null && !((AnnotationsControl)page.Controls[0]).Close(this, new CancelEventArgs()))
                RemovePage(page);
            UpdateCommands();
        }

        void TintImage()
        {
            using (ColorDialog dlg = new ColorDialog())
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    _manager.forceColor(dlg.Color);
        }

        /// <summary>
        /// Removes a document's tab. Mono's TabControl fails, or leaves the next page hidden and
        /// inactive, when the selected page is removed; so a neighbour is selected first.
        /// </summary>
        void RemovePage(TabPage page)
        {
            int index = _tabs.TabPages.IndexOf(page);
            if (_tabs.SelectedTab == page)
                _tabs.SelectedIndex = _tabs.TabCount == 1 ? -1 : (index == 0 ? 1 : index - 1);
            _tabs.TabPages.Remove(page);
        }

        #region Save, extra info, realize, e-mail and print

        void AddSaveAndPrintItems(ToolStripMenuItem file)
        {
            Item(file, "Annotations save format...", "SaveFormat", _manager.SaveFormat);
            Item(file, "Extra info...", "SaveAs", EditExtraInfo);
            Item(file, "Realize to file...", "Realize", RealizeToFile);
            Item(file, "Send as e-mail", "SaveAs", imageEmail);
            Item(file, "Print with printer choice...", "Print", _manager.PrintWithPrinterSelecting);
        }

        /// <summary>
        /// Shows the active document's extra info to be changed; it is written with the next save.
        /// </summary>
        void EditExtraInfo()
        {
            AnnotationsControl doc = _manager.ActiveAnnotationsControl;
            // Held as object so SetValue changes the same instance that is assigned back, whether
            // ExtraInfo is a class or a struct.
            object info = doc.ExtraInfo;
            using (Form form = new Form { Text = "Extra info", Size = new Size(440, 460), StartPosition = FormStartPosition.CenterParent })
            using (DataGridView grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, RowHeadersVisible = false })
            {
                grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
                grid.Columns.Add("Field", "Field");
                grid.Columns.Add("Value", "Value");
                grid.Columns[0].ReadOnly = true;
                // Only string fields are listed; other field types are neither shown nor changed.
                foreach (FieldInfo field in typeof(ExtraInfo).GetFields())
                    if (field.FieldType == typeof(string))
                        grid.Rows.Add(field.Name, field.GetValue(info));
                form.Controls.Add(grid);
                form.Controls.Add(new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK });
                if (form.ShowDialog(this) != DialogResult.OK)
                    return;
                // Commits a cell still being edited so its text is part of the values read below.
                grid.EndEdit();
                foreach (DataGridViewRow row in grid.Rows)
                    typeof(ExtraInfo).GetField((string)row.Cells[0].Value).SetValue(info, row.Cells[1].Value as string);
                doc.ExtraInfo = (ExtraInfo)info;
            }
        }

        void RealizeToFile()
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Filter = "JPEG (*.jpg)|*.jpg|TIFF (*.tif)|*.tif|BMP (*.bmp)|*.bmp";
                dlg.InitialDirectory = _defaultFolder;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    _manager.RealizeToFile(dlg.FileName, new[] { RasterImageFormat.Jpeg, RasterImageFormat.Tif, RasterImageFormat.Bmp }[dlg.FilterIndex - 1]);
            }
        }

        #endregion

        void ShowPanWindow()
        {
            Form pan = new Form();
            pan.Text = "Pan window";
            pan.Size = new Size(250, 250);
            _manager.PanViewer.Dock = DockStyle.Fill;
            pan.Controls.Add(_manager.PanViewer);
            // The shared PanViewer is taken out before the form closes, so it is not disposed with
            // the form and can be shown again.
            pan.FormClosing += delegate { pan.Controls.Remove(_manager.PanViewer); };
            pan.Show(this);
        }

        #region IMainWindow

        public void Show(AnnotationsControl child, bool changeSelection)
        {
            TabPage page = new TabPage(child.Text);
            child.Dock = DockStyle.Fill;
            // Keeps the tab title in step with the document's title.
            child.TextChanged += delegate { page.Text = child.Text; };
            page.Controls.Add(child);
            _tabs.TabPages.Add(page);
            if (changeSelection)
            {
                _tabs.SelectedTab = page;
                _manager.SetActive(child);
            }
        }

        public List<AnnotationsControl> OpenControls
        {
            get
            {
                // A new list in tab order on every call; changing it does not change the tabs.
                List<AnnotationsControl> list = new List<AnnotationsControl>();
                foreach (TabPage page in _tabs.TabPages)
                    list.Add((AnnotationsControl)page.Controls[0]);
                return list;
            }
        }

        /// <summary>
        /// Enables and checks each menu item the way the library's CheckEnabled answers.
        /// </summary>
        public void UpdateCommands()
        {
            UpdateItems(_menu.Items);
        }

        void UpdateItems(ToolStripItemCollection items)
        {
            // Every item in the menu tree must be a ToolStripMenuItem, since each one is cast as
            // it is enumerated.
            foreach (ToolStripMenuItem item in items)
            {
                // Children are updated first, so untagged submenus still have their items
                // refreshed.
                UpdateItems(item.DropDownItems);
                if (item.Tag == null)
                    continue;
                bool? state = _manager.CheckEnabled((string)item.Tag);
                // null disables the item, true enables and checks it, false enables it without a
                // check.
                item.Enabled = state != null;
                item.Checked = state == true;
            }
        }

        public void UpdateCommandsEx() { UpdateCommands(); }
        public void UpdateLineStyle(System.Drawing.Drawing2D.DashStyle dashstyle, float weight) { }
        public void updateColorFont(Color newColor) { }
        public void updateColorLine(Color newColor) { }
        public void updateColorFill(Color newColor) { }

        public int CloseImageBySourceType(ImageSource imgSource)
        {
            int closed = 0;
            // Iterates over a copy because RemovePage changes TabPages during the loop.
            foreach (TabPage page in new List<TabPage>(OpenTabs()))
            {
                AnnotationsControl ctrl = (AnnotationsControl)page.Controls[0];
                // A flag test: a document matches when its ImageSource shares any bit with
                // imgSource, and it is counted only if Close lets it go.
                if ((ctrl.ImageSource & imgSource) != 0 && !ctrl.Close(this, new CancelEventArgs()))
                {
                    RemovePage(page);
                    closed++;
                }
            }
            return closed;
        }

        IEnumerable<TabPage> OpenTabs()
        {
            foreach (TabPage page in _tabs.TabPages)
                yield return page;
        }

        public void imageMouseMove(int x, int y, ImageSource imageSrc, RasterColor rcPix)
        {
            _status.Text = string.Format("{0}, {1}  RGB {2}, {3}, {4}", x, y, rcPix.R, rcPix.G, rcPix.B);
        }

        public void imageMouseClick(int x, int y, int width, int bpp, ImageSource imageSrc) { }

        public void progress(string caption, int percentageCompleted, eProgressItemType progressType)
        {
            // Calls from other threads are re-posted to the UI thread without waiting for them.
            if (InvokeRequired)
            {
                BeginInvoke((MethodInvoker)delegate { progress(caption, percentageCompleted, progressType); });
                return;
            }
            _status.Text = caption;
            _progress.Style = progressType == eProgressItemType.Marquee ? ProgressBarStyle.Marquee : ProgressBarStyle.Continuous;
            // Clamped to 0..100 for the bar: 150 shows 100 and -5 shows 0.
            _progress.Value = Math.Max(0, Math.Min(100, percentageCompleted));
        }

        /// <summary>
        /// An unknown key falls back to the English text the caller supplies.
        /// </summary>
        public string localizedString2(string strId, string strUs) { return _strings.GetString(strId) ?? strUs; }
        /// <summary>
        /// An unknown key falls back to the key itself, so "Foo" shows as "Foo".
        /// </summary>
        public string localizedString1(string strId) { return _strings.GetString(strId) ?? strId; }
        public ResourceManager getResourceManager() { return _strings; }
        public Image getImage(string desc) { return null; }

        public void setDefaultImageDirectory(string newDefaultFolder) { _defaultFolder = newDefaultFolder; }
        /// <summary>
        /// Arial 10 pt regular; invokeAddTextObject also uses it for the counting labels.
        /// </summary>
        public AnnFont getFont() { return new AnnFont(new FontFamily("Arial"), new AnnLength(10, AnnUnit.Point), FontStyle.Regular); }
        public Color getForeColor() { return Color.Yellow; }
        public int getDecimals() { return _decimals; }
        public AnnUnit getUnit() { return AnnUnit.Micrometer; }
        public void canOpenGalleryFile(ThumbGallery tg, bool canOpen) { _openSelected.Enabled = canOpen; }

        public void saveThere(string fileName, RasterImageFormat format, int qualityFactor, bool saveAnnotations, bool saveExtraInfo)
        {
            _manager.SaveAsEx(fileName, format, qualityFactor, false, saveAnnotations, saveExtraInfo);
        }

        public void debugPrint(string dbg) { Console.WriteLine(dbg); }
        public LeadManager getLeadManager() { return _manager; }
        public ExtraInfo createStillExtraInfo() { return new ExtraInfo { Software = Text, DateTime = DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss") }; }

        public void invokeCreateCameraAnnotationForm(int width, int height, string captionName, int bitsPerPixel, IntPtr byteRow, int dpi,
            ExtraInfo extraInfo, ImageSource imgSrc, bool showBehind)
        {
            // Invoke makes the calling thread wait until the still form has been created on the UI
            // thread.
            Invoke((MethodInvoker)delegate { _manager.createStillAnnotationForm(width, height, captionName, bitsPerPixel, byteRow, dpi, extraInfo, imgSrc, showBehind); });
        }

        public bool updateGuiDpiFromFile(int dpi) { return true; }

        public string compactPath(string fullPath)
        {
            // Keeps the last 37 characters after "...", so a longer path is shown in exactly 40
            // characters.
            return fullPath.Length <= 40 ? fullPath : "..." + fullPath.Substring(fullPath.Length - 37);
        }

        public void imageSaveAs() { _manager.SaveAs(true, true, _defaultFolder); }
        public void imageEmail() { _manager.SendImage(); }
        public void imagePrint() { _manager.Print(); }

        // No extended focus/exposure, no camera settings, no fast save, no calibration bar in this host.
        public void ExtendedFocus(string[] srcFiles, string dstFile) { }
        public void ExtendedExposure(string[] srcFiles, string dstFile) { }
        public string settingsTagToHuman(string settingsTag) { return settingsTag; }
        public bool settingsTagToCamera(string settingsTag) { return false; }
        public uint settingsTagToCameraId(string settingsTag) { return 0; }
        public void imageFastSave() { }
        public void insertCalibrationBar() { }

        #endregion

        /// <summary>
        /// Windows Forms dialogs such as the file and colour dialogs need the single-threaded
        /// apartment.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            MainWindow window = new MainWindow();
            // The arguments are handled once the window has loaded, so documents open into a
            // window that already exists.
            window.Load += delegate
            {
                List<string> folders = new List<string>();
                foreach (string file in args)
                    if (System.IO.Directory.Exists(file))
                        folders.Add(file);
                    else
                        window.getLeadManager().FileOpenRecentDocument(file);
                if (folders.Count > 0)
                    window.ShowGalleries(folders[0], folders[folders.Count - 1]);
            };
            Application.Run(window);
        }
    }

    /// <summary>
    /// The English text of every string key the library asks for.
    /// </summary>
    public class DefaultStrings : ResourceManager
    {
        /// <summary>
        /// Keys the library asks for mapped to their English text.
        /// </summary>
        static readonly Dictionary<string, string> Texts = new Dictionary<string, string>
        {
            { "AnnotationsHasChanged", "The image or its annotations have changed." },
            { "SaveTheChanges", "Save the changes?" },
            { "saveDialogCaption", "Save image as" },
            { "MainForm_btnViewFlipHorizontal", "Flip Horizontal" },
            { "MainForm_btnFlipAnnHorizontal", "Flip Horizontal" },
            { "cnt_Segmentation", "Segmentation" }, { "cnt_Morphing", "Morphing" },
            { "cnt_Counting", "Counting" }, { "cnt_ObjectCount", "Object count" },
            { "ContrastDialog", "Contrast" }, { "ContrastDialog_btnOk", "OK" }, { "ContrastDialog_btnCancel", "Cancel" },
            { "ContrastDialog_gbContrast", "Contrast" }, { "ContrastDialog_lblBeforelabel", "Before" },
            { "ContrastDialog_lblAfterlabel", "After" },
            { "LeadManager_EffectColorCountMessage", "Number of unique colors: {0}" },
            { "LeadManager_FlipImageAndAnnotationsDecryptorPresentWarningText", "The image has decrypting annotations and cannot be flipped." },
            { "LeadManager_FlipImageAndAnnotationsDecryptorPresentWarningCaption", "Flip" },
            { "LeadManager_RotateImageAndAnnotationsDecryptorPresentWarningText", "The image has decrypting annotations and cannot be rotated." },
            { "LeadManager_RotateImageAndAnnotationsDecryptorPresentWarningCaption", "Rotate" },
            { "LeadManager_MeasAreaIs", "a: " }, { "LeadManager_MeasPerimeterIs", "p: " },
            { "LeadManager_ResizeTrimError", "The trim rectangle is outside the image." },
            { "LeadManager_SaveAnnotationsSaveAsTagsWarning", "The annotations could not be saved as a TIFF tag." },
            { "LeadManager_SendMailSubject", "Image" },
            { "MAPI_SendMailError", "The mail program could not take the message (MAPI error {0})." },
            { "LeadManager_UnitMicrometer", " µm" }, { "LeadManager_UnitMillimeter", " mm" },
            { "LeadManager_UnitCentimeter", " cm" }, { "LeadManager_UnitInch", " in" },
            { "MeasurementSquare", "²" },
            { "LeadManager_MicronAbbreviation", "µm" },
            { "LeadManager_AngularUnitDegree", "Degree (º)" }, { "LeadManager_AngularUnitRadian", "Radian (rad)" },
            { "OverwriteExistingFile", "A file of this name already exists here. Replace it?" },
            { "FileAlreadyExist", "File already exists" },
            { "MainForm_buttonItemFastSaveLocation", "Select Directory" }, { "ThumbSelectedText", "selected" },
            { "ThumbBtnOpenText", "Open" }, { "ThumbBtnOpenImageText", "Open" }, { "ThumbBtnSendText", "Send" },
            { "ThumbBtnDeleteText", "Delete" }, { "ThumbBtnSendAsEmailText", "... as email attachment" },
            { "ThumbBtnSaveImageToThisGalleryText", "Save image in this gallery" },
            { "ThumbBtnSaveAsText", "Save as" }, { "ThumbLabelSaveAsText", "Save" }, { "ThumbBtnSaveFormatText", "Format: " },
            { "Thumb_jpg", "jpg" }, { "Thumb_bmp", "bmp" }, { "Thumb_tif", "tif" }, { "Thumb_j2k", "j2k" },
            { "ThumbRtnSaveQualityText", "Quality" },
            { "ThumbBtnCopySettingsToCameraText", "Copy settings from this image to camera" },
            { "ThumbBtnExtendedFocusText", "Extended Focus" }, { "ThumbBtnExtendedExposureText", "Extended Exposure" },
            { "ThumbBtnChangeDirectoryText", "Change directory" },
            { "ThumbBtnMakeThisFolderDefaultFolderText", "Make this the default directory" },
            { "ThumbBtnSize", "Thumbnail size" }, { "ThumbBtnSizeSmall", "Small" }, { "ThumbBtnSizeMedium", "Medium" },
            { "ThumbBtnSizeLarge", "Large" },
        };

        public override string GetString(string name) { return GetString(name, null); }

        public override string GetString(string name, CultureInfo culture)
        {
            string text;
            // Returns null for an unknown key, which the localizedString methods replace with
            // their fallbacks.
            return Texts.TryGetValue(name, out text) ? text : null;
        }
    }
}
