/*
 * A WinForms user control that fills itself with a RasterImageViewer and pairs that viewer with an
 * AnnAutomation, reaching the main window, status bar and automation manager through the shared
 * LeadManager. After construction, either Initialize (an image with an optional file name) or
 * initializeCameraView (a new blank frame buffer) sets the image, paint properties and interactive
 * mode. It then creates the automation, matches its DPI to the image, hooks annotation events that
 * refresh the main window's commands, and grows the container bounds to cover the image. Viewer
 * events are forwarded to the manager, and a finished region selection becomes a floater. Close
 * asks to save dirty work and, unless cancelled, unregisters the automation and disposes the
 * viewer and container.
 */
using System;
using System.ComponentModel;

using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

using Leadtools;
using Leadtools.Demos;
using Leadtools.Codecs;
using Leadtools.Annotations;
using Leadtools.WinForms;
using Leadtools.ImageProcessing;

namespace Lead.UI
{
	/// <summary>
	/// One instance per open document; the Automation property links it to its annotation
	/// automation by comparing viewers, not by a stored reference.
	/// </summary>
	public class AnnotationsControl : UserControl
	{
        public enum imageTypeTag : int
        {
            CameraLiveImage = 0,
        }
        // Private variables
        private string  _imageFileName = string.Empty;
        /// <summary>
        /// Starts as None; Close compares it with CameraLive to tell the main window that the live
        /// view is going away.
        /// </summary>
        private ImageSource _imageSource = ImageSource.None;
        /// <summary>
        /// Saved together with _imageFileName through SaveExtraInfo when the user chooses Yes in
        /// the Close prompt.
        /// </summary>
        private ExtraInfo _extraInfo;
        LeadManager _leadManager;
        RasterImageViewer _viewer;

        // Methods windows to get path name of file as compacted text string
        [System.Runtime.InteropServices.DllImport("shlwapi.dll", SetLastError = true, EntryPoint = "PathCompactPathEx", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        static extern bool PathCompactPathEx([System.Runtime.InteropServices.Out] StringBuilder pszOut, string pszSrc, int cchMax, int dwFlags);


        // Constructor
        public AnnotationsControl(Color preferedThemeColor)
        {
            // Every handler below depends on this cached manager, so it is assigned before
            // InitClass hooks any viewer event.
            _leadManager = LeadManager.Manager;
            InitClass(preferedThemeColor);
            // Default extra info
            _extraInfo = new ExtraInfo();
        }
        #region Properties
        public ImageSource ImageSource 
        {
            get { return _imageSource; }
            set { _imageSource = value; }
        }
        public string ImageFileName
        {
            get { return _imageFileName; }
            set { _imageFileName = value; }
        }
        public ExtraInfo ExtraInfo
        {
            get { return _extraInfo; }
            set { _extraInfo = value; }
        }
        /// <summary>
        /// Only an alias for Text, so setting it also raises this control's TextChanged event.
        /// </summary>
        public string FilePath
        {

            get { return (Text); }
            set { Text = value; }
        }
        #endregion

        #region Initialization
		//Classinit called from within constructor to initialize the class.
		void InitClass(Color preferedThemeColor)
		{
            // Create and add the viewer control
            _viewer = new RasterImageViewer();
            _viewer.Dock = DockStyle.Fill;
            _viewer.BorderStyle = BorderStyle.None;

            // The viewer is the control's only child and fills it, so all mouse and key input
            // reaches the handlers hooked below.
            this.Controls.Add(_viewer);
            _viewer.BringToFront();

            _viewer.MouseMove += new MouseEventHandler(_viewer_MouseMove);
            _viewer.KeyDown += new KeyEventHandler(_viewer_KeyDown);
            _viewer.SizeModeChanged += new EventHandler(_viewer_SizeModeChanged);
            _viewer.InteractiveModeEnded += new EventHandler(_viewer_InteractiveModeEnded);
            _viewer.FloaterImageChanged += new EventHandler(_viewer_FloaterImageChanged);
            _viewer.FloaterVisibleChanged += new EventHandler(_viewer_FloaterVisibleChanged);
            _viewer.BringToFront();
            // Set magnify glass settings
            _viewer.MagnifyGlass.Size = new Size(200, 200);
            // The glass border follows the theme colour given to the constructor; the other glass
            // settings are fixed.
            _viewer.MagnifyGlass.BorderColor = preferedThemeColor;
            _viewer.MagnifyGlass.BorderWidth = 2;
            _viewer.MagnifyGlass.Crosshair = RasterMagnifyGlassCrosshair.None;
            _viewer.MagnifyGlass.CrosshairColor = Color.Green;
            _viewer.MagnifyGlass.CrosshairWidth = 1;
            _viewer.MagnifyGlass.RoundRectangleEllipseSize = new Size(30, 30);
            // A 200 by 200 glass at scale 2 shows about a 100 by 100 area of the displayed image,
            // magnified twice.
            _viewer.MagnifyGlass.ScaleFactor = 2.0F;
            _viewer.MagnifyGlass.Shape = RasterMagnifyGlassShape.Ellipse;
		}
		#endregion

        /// <summary>
        /// Both floater events only ask the manager to reapply its floater paint settings; the
        /// viewer state is read there.
        /// </summary>
        void _viewer_FloaterVisibleChanged(object sender, EventArgs e)
        {
            _leadManager.SetFloaterPaintValues();
        }
        void _viewer_FloaterImageChanged(object sender, EventArgs e)
        {
            _leadManager.SetFloaterPaintValues();
        }
        void _viewer_InteractiveModeEnded(object sender, EventArgs e)
        {
            // Only the end of a Region drag is handled; other interactive modes finish without any
            // action here.
            if (_viewer.InteractiveMode == RasterViewerInteractiveMode.Region)
            {
                // The floater is built from the current region, so this must run before
                // MakeRegionEmpty clears it; the mode then switches to Floater so the user can
                // move the copy.
                _viewer.RegionToFloater();
                _viewer.FloaterVisible = true;
                _viewer.AnimateFloater = true;

                _viewer.InteractiveMode = RasterViewerInteractiveMode.Floater;

                _viewer.Image.MakeRegionEmpty();

                _leadManager.MainWindow.UpdateCommands();
            }
        }

        void _viewer_SizeModeChanged(object sender, EventArgs e)
        {
            _leadManager.MainWindow.UpdateCommands();
        }

        void CleanUp()
        {
        }

        /// <summary>
        /// Return the viewer
        /// </summary>
        /// <returns>Return the Viewer control</returns>
        public RasterImageViewer Viewer { get { return _viewer; } }

        /// <summary>
        /// Return the automation instance related to this control
        /// </summary>
        /// <returns>Automation instance</returns>
        public AnnAutomation Automation
        {
            // Searches the manager's list on every access, so it returns null whenever no
            // automation holds this viewer, for example before initialization or after Close
            // removed it.
            get
            {
                // Find the associated automation instance
                foreach (AnnAutomation autom in _leadManager.AutomationManager.Automations)
                    if (_viewer.Equals(autom.Viewer))
                        return autom;

                return null;
            }
        }

        /// <summary>
        /// With a container, the status bar shows pixel coordinates followed by the logical ones,
        /// e.g. "120, 45 (x, y)" with the logical pair from the container's converter and
        /// transform; otherwise only the pixel pair is shown.
        /// </summary>
        void _viewer_MouseMove(object sender, MouseEventArgs e)
        {
            // Display order of positions.
            if (Automation.Container != null)
            {
                // values direct from mouse are pixels
                AnnPoint virtPoint = new AnnPoint((float)e.X, (float)e.Y, AnnUnit.Pixel);

                // Now get the annotation positions for conversions
                AnnTransformer trans = new AnnTransformer(Automation.Container.UnitConverter, Automation.Container.Transform);
                // The transformer combines the container's unit converter, whose DPI was set from
                // the image, with its current transform, so the logical point follows zoom and
                // scroll.
                AnnPoint logicalPath = trans.PointToLogical(virtPoint);

                _leadManager.SetStatusBarText(String.Format("{0}, {1} ({2}, {3})", virtPoint.X, virtPoint.Y, logicalPath.X, logicalPath.Y));
            }
            else
                _leadManager.SetStatusBarText(String.Format("{0}, {1}", e.X, e.Y));
        }

        void _viewer_KeyDown(object sender, KeyEventArgs e)
        {
            // Keys already handled elsewhere are left alone; this handler only claims the plus and
            // minus keys from both the numeric pad and the main keyboard.
            if (!e.Handled)
            {
                if (e.KeyCode == Keys.Add
                    || e.KeyCode == Keys.Oemplus
                    || e.KeyCode == Keys.Subtract
                    || e.KeyCode == Keys.OemMinus)
                {
                    // Handle the Keys for the viewer
                    e.Handled = true;
                }
            }
        }

		//raised event.when value property.is changed 
		event EventHandler _textChangedHandler;
		/// <summary>
		/// Declares its own TextChanged with explicit accessors, which hides the inherited Control
		/// event; handlers added through this type go into _textChangedHandler and are invoked by
		/// the Text setter.
		/// </summary>
		public event EventHandler TextChanged
		{
			// Synchronized makes add and remove lock on the instance, so concurrent subscriptions
			// do not lose a combined delegate.
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add
			{
				_textChangedHandler = (EventHandler)Delegate.Combine(_textChangedHandler, value);
			}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove
			{
				_textChangedHandler = (EventHandler)Delegate.Remove(_textChangedHandler, value);
			}
		}

        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                // The event fires after every assignment, even when the new text equals the old
                // one.
                base.Text = value;
                // Sanity
                if (_textChangedHandler != null)
                    _textChangedHandler(this, new EventArgs());
            }
        }

        #region Viewer/Image/Automatino Initialization
        /// <summary>
        /// Caption rule: a null name gives "Untitled", a name of an existing file is shortened to
        /// at most 22 characters, and any other name is shown as given.
        /// </summary>
        internal void Initialize(RasterPaintProperties paintProperties, RasterViewerInteractiveMode interactiveMode, RasterImage image, string fileName, bool animateRegions)
        {
            // Set MDI caption
            if (fileName == null)
                Text = "Untitled";
            else
            {
                // set the text properly for demos
                Text = fileName;
                if (File.Exists(fileName))
                {
                    // For example, a long path to an existing file is shortened by the shell with
                    // an ellipsis so that it fits within 22 characters.
                    Text = compactPathEx(fileName, 22);
                }
             }

            // Add our image to the viewer
            _viewer.BeginUpdate();
            // Setting the image, alignment, paint properties, timer and mode inside BeginUpdate
            // and EndUpdate lets the viewer apply them together.
            _viewer.Image = image;

            _viewer.HorizontalAlignMode = RasterPaintAlignMode.Center;
            _viewer.VerticalAlignMode = RasterPaintAlignMode.Center;

            // Set our paintproperties
            UpdatePaintProperties(paintProperties);

            // Set our animate regions flag
            UpdateAnimaterRegions(animateRegions);

            // Set our interactive mode
            _viewer.InteractiveMode = interactiveMode;

            // Register for image changed events
            if (_viewer.Image != null)
                _viewer.Image.Changed += new EventHandler<RasterImageChangedEventArgs>(Image_Changed);

            // The automation is created only after the viewer holds its image, because its unit
            // converter DPI is read from that image next.
            _viewer.EndUpdate();


            // Create a Automation Object
            AnnAutomation automation = new AnnAutomation(_leadManager.AutomationManager, _viewer);

            // Match the annotations DPI to the raster image
            automation.Container.UnitConverter.DpiX = _viewer.Image.XResolution;
            // With the container DPI equal to the image resolution, annotation units and image
            // pixels convert consistently.
            automation.Container.UnitConverter.DpiY = _viewer.Image.YResolution;

            // Register all automation events
            automation.Container.Objects.ItemAdded += new EventHandler<RasterCollectionEventArgs<AnnObject>>(Objects_ItemAddedRemoved);
            // Adds and removes share one handler that only refreshes commands; unlike the camera
            // path, Objects_ItemAdded is not hooked here.
            automation.Container.Objects.ItemRemoved += new EventHandler<RasterCollectionEventArgs<AnnObject>>(Objects_ItemAddedRemoved);
            // Only this path hooks the smoothing switch, so camera documents draw annotations
            // without the manager's AntiAlias setting being applied.
            automation.Container.BeforeDrawingObjects += new EventHandler<AnnPaintEventArgs>(Container_BeforeDrawingObjects);

            automation.CurrentDesignerChanged += new EventHandler(automation_CurrentDesignerChanged);
            automation.AfterObjectChanged += new EventHandler<AnnAfterObjectChangedEventArgs>(automation_AfterObjectChanged);
            automation.ImageDirtyChanged += new EventHandler(automation_ImageDirtyChanged);
            automation.UndoRedoChanged += new EventHandler(automation_UndoRedoChanged);

            // Update the UI
            _leadManager.MainWindow.UpdateCommands();

            // If we are loading an image file and the annotations exist in this file , load them
            if (fileName != null)
            {               
                // Annotations stored with the file are loaded into the new container before the
                // bounds check below.
                _leadManager.LoadAnnotations(fileName, automation.Container);               
            }

            AnnRectangle rect ;
            // Bounds are reset to the full image when either edge falls short; for a 1024 by 768
            // image and bounds of 2000 by 500, the bottom check triggers and the bounds become 0,
            // 0, 1024, 768.
            if (automation.Container.Bounds.Right < image.Width ||  automation.Container.Bounds.Bottom < image.Height)
            {
                rect = new AnnRectangle(0, 0, image.Width, image.Height);
                automation.Container.Bounds = rect;
            }
        }
        /// <summary>
        /// Runs for changes to the image itself; subscribed in Initialize only when an image was
        /// supplied.
        /// </summary>
        private void Image_Changed(object sender, RasterImageChangedEventArgs e)
        {
            UpdateText();
            _leadManager.MainWindow.UpdateCommands();
        }

        private void UpdateText()
        {
        }

        /// <summary>
        /// The animate-regions flag is applied as the viewer's timer switch.
        /// </summary>
        private void UpdateAnimaterRegions(bool animateRegions)
        {
            _viewer.EnableTimer = animateRegions;
        }
        public void UpdatePaintProperties(RasterPaintProperties paintProperties)
        {
            _viewer.PaintProperties = paintProperties;
        }

        /// <summary>
        /// Hooked only for camera views: every added object makes the manager reapply its active
        /// DPI and refresh its semi-custom objects.
        /// </summary>
        private void Objects_ItemAdded(object sender, RasterCollectionEventArgs<AnnObject> e)
        {

            int dpi = LeadManager.Manager.getActiveDpi();
            LeadManager.Manager.setDpi(dpi);
            LeadManager.Manager.updateAllSemiCustom();
            

        }
        private void Objects_ItemAddedRemoved(object sender, RasterCollectionEventArgs<AnnObject> e)
        {
            _leadManager.MainWindow.UpdateCommands();
        }

        /// <summary>
        /// Reads the manager's AntiAlias flag on each paint, so toggling it takes effect at the
        /// next redraw.
        /// </summary>
        private void Container_BeforeDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            e.Graphics.SmoothingMode = _leadManager.AntiAlias ? SmoothingMode.AntiAlias : SmoothingMode.None;
        }

        private void automation_CurrentDesignerChanged(object sender, EventArgs e)
        {
            _leadManager.CurrentDesignerChanged();
            _leadManager.MainWindow.UpdateCommands();
        }

        /// <summary>
        /// Any completed object change also refreshes the manager's semi-custom objects, after the
        /// command update.
        /// </summary>
        private void automation_AfterObjectChanged(object sender, AnnAfterObjectChangedEventArgs e)
        {
            _leadManager.MainWindow.UpdateCommands();
            LeadManager.Manager.updateAllSemiCustom();
        }

        private void automation_ImageDirtyChanged(object sender, EventArgs e)
        {
            _leadManager.MainWindow.UpdateCommands();
        }

        private void automation_UndoRedoChanged(object sender, EventArgs e)
        {
            _leadManager.MainWindow.UpdateCommands();
        }
        #endregion

        #region Close

        /// <summary>
        /// Close the tab page
        /// </summary>
        public bool Close(object sender, CancelEventArgs e)
        {
            // Read once because the property searches the automation list on each access.
            AnnAutomation automation = Automation;
            if (automation != null)
            {
                // If the tab has an image saving is needed
                if (automation.ObjectsDirty || automation.ImageDirty)
                {
                    // Ask the user to save before closing
                  string message = _leadManager.MainWindow.localizedString1("AnnotationsHasChanged")+ Environment.NewLine +_leadManager.MainWindow.localizedString1("SaveTheChanges");
                    // Yes saves the image in its original format and then the extra info, No
                    // closes without saving, and Cancel keeps the document open.
                    switch (Messager.ShowQuestion(_leadManager.MainWindow, message, MessageBoxButtons.YesNoCancel))
                    {
                        case DialogResult.Yes:
                            {
                                try
                                {
                                    _leadManager.Save(true, true, automation.Viewer.Image.OriginalFormat);
                                    _leadManager.SaveExtraInfo(_imageFileName, _leadManager.AutomationManager.RasterCodecs, _extraInfo);
                                }
                                catch (Exception ev)
                                {
                                    // A failed save shows the error with this control's caption
                                    // and cancels the close, so unsaved work is not disposed.
                                    Messager.ShowFileSaveError(_leadManager.MainWindow, this.Text, ev);
                                    e.Cancel = true;
                                }
                            }
                            break;

                        case DialogResult.Cancel:
                            e.Cancel = true;
                            break;
                    }
                }
                // Cleanup order matters: the automation leaves the manager's list first, the pan
                // viewer drops this viewer, and only then are the viewer and container disposed.
                if (!e.Cancel)
                {
                    // Cleanup
                    _leadManager.AutomationManager.Automations.Remove(automation);
                    // This control's viewer is disposed; the pan viewer lets go of it when it
                    // showed it, and keeps showing another document's viewer.
                    if (_leadManager.PanViewer.PanViewer.Viewer == _viewer)
                    {
                        _leadManager.PanViewer.PanViewer.Viewer = null;
                    }
                    _viewer.Dispose();
                    automation.Container.Dispose();
                }
            }
            // This check runs whether or not the close was cancelled and even when no automation
            // was found.
            if (this.ImageSource == ImageSource.CameraLive)
            {
                _leadManager.MainWindow.LiveWindowIsClosing();
                _leadManager.MainWindow.UpdateCommands();
            }
            // True means the close was cancelled and the document stays open.
            return e.Cancel;
        }
        #endregion

        #region Active

        /// <summary>
        /// Determines if the viewer for this control is active or not
        /// </summary>
        public bool IsActive
        {
            get
            {
                return (Automation.Active);

            }
            // Setting has no effect while no automation holds this viewer.
            set
            {
                if (Automation != null)
                {
                    Automation.Active = value;
                }
            }
        }
        #endregion

        
        private void _viewer_Click(object sender, EventArgs e)
        {
            int x = ((MouseEventArgs)e).X;
            int y = ((MouseEventArgs)e).Y;
            int clicks = ((MouseEventArgs)e).Clicks;
        
        }


        #region Load camera image
        /// <summary>
        /// Creates an empty image in conventional memory with Bgr order and bottom-left
        /// perspective, with no palette and no user buffer, and returns the viewer's image so the
        /// caller can fill camera frames into it.
        /// </summary>
        public RasterImage initializeCameraView(int Width, int Height, int bpp, int dpi, RasterPaintProperties paintProperties, RasterViewerInteractiveMode interactiveMode, string captionName)
        {
            // The caller's bpp is used directly as bits per pixel; 32 leaves room for alpha.
            int lPixelSize = bpp; // 32 is preferred so that the alpha can be supported.
            bool animateRegions = false;

            RasterImage image = null;
            RasterByteOrder order = RasterByteOrder.Bgr;

            RasterViewPerspective perspective = RasterViewPerspective.BottomLeft;

            try
            {
                image = new RasterImage(RasterMemoryFlags.Conventional, Width, Height, lPixelSize, order, perspective, null, IntPtr.Zero, 0);
            }
            catch (Exception ex)
            {
                // Any creation failure is rethrown as a plain Exception whose message is the full
                // text of the original exception.
                throw new Exception(ex.ToString());                
            }

            _viewer.Image = image;
            // Hooked only for camera views; the handler casts the click arguments to
            // MouseEventArgs.
            _viewer.Click += new EventHandler(this._viewer_Click);
            // set the text properly
            this.Text = captionName;
            // Add our image to the viewer
            _viewer.BeginUpdate();
            _viewer.Image = image;

            try
            {
                // If the image rejects the requested resolution, both axes fall back to 150;
                // normally a dpi of 300 gives 300 on both axes.
                _viewer.Image.XResolution = dpi;
                _viewer.Image.YResolution = dpi;
            }
            catch
            {
                _viewer.Image.XResolution = 150;
                _viewer.Image.YResolution = 150;
            }
            _viewer.HorizontalAlignMode = RasterPaintAlignMode.Center;
            _viewer.VerticalAlignMode = RasterPaintAlignMode.Center;

            // Set our paintproperties
            UpdatePaintProperties(paintProperties);

            // Set our animate regions flag
            UpdateAnimaterRegions(animateRegions);

            // Set our interactive mode
            _viewer.InteractiveMode = interactiveMode;


            _viewer.EndUpdate();


            // Create a Automation Object
            AnnAutomation automation = new AnnAutomation(_leadManager.AutomationManager, _viewer);

            // Match the annotations DPI to the raster image
            automation.Container.UnitConverter.DpiX = _viewer.Image.XResolution;
            automation.Container.UnitConverter.DpiY = _viewer.Image.YResolution;

            // Register all automation events
            automation.Container.Objects.ItemAdded += new EventHandler<RasterCollectionEventArgs<AnnObject>>(Objects_ItemAddedRemoved);
            // Camera containers get both add handlers: the command refresh and the DPI and
            // semi-custom update in Objects_ItemAdded.
            automation.Container.Objects.ItemAdded += new EventHandler<RasterCollectionEventArgs<AnnObject>>(Objects_ItemAdded);
            automation.Container.Objects.ItemRemoved += new EventHandler<RasterCollectionEventArgs<AnnObject>>(Objects_ItemAddedRemoved);

            automation.CurrentDesignerChanged += new EventHandler(automation_CurrentDesignerChanged);
            automation.AfterObjectChanged += new EventHandler<AnnAfterObjectChangedEventArgs>(automation_AfterObjectChanged);
            automation.ImageDirtyChanged += new EventHandler(automation_ImageDirtyChanged);
            automation.UndoRedoChanged += new EventHandler(automation_UndoRedoChanged);

            // Update the UI
            _leadManager.MainWindow.UpdateCommands();

            AnnRectangle rect;
            // The same bounds rule as in Initialize, applied to the fresh camera container.
            if (automation.Container.Bounds.Right < image.Width || automation.Container.Bounds.Bottom < image.Height)
            {
                rect = new AnnRectangle(0, 0, image.Width, image.Height);
                automation.Container.Bounds = rect;
            }

            return _viewer.Image;

        }

        #endregion

        #region Caption Path

        /// <summary>
        /// Return the image shown in the viewer
        /// </summary>
        public RasterImage getImage()
        {
            // Returns the viewer's current image property.
            return _viewer.Image;
        }

        /// <summary>
        /// Shortens a path for display with the shell function; on failure the full path is
        /// returned unchanged.
        /// </summary>
        public static string compactPathEx(string fullPath, int charCnt)
        {


            // The 260-character buffer is the usual Windows path length limit.
            System.Text.StringBuilder sb = new StringBuilder(260);
            // cchMax counts the terminating null, so passing charCnt + 1 allows up to charCnt
            // visible characters; for 22, cchMax is 23.
            if (PathCompactPathEx(sb, fullPath, charCnt + 1, 0))
            {
                return sb.ToString();
            }
            return fullPath;
        }

        #endregion

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // AnnotationsControl
            // 
            this.Name = "AnnotationsControl";
            this.Load += new System.EventHandler(this.AnnotationsControl_Load);
            this.ResumeLayout(false);

        }

        private void AnnotationsControl_Load(object sender, EventArgs e)
        {

        }


        }
}
