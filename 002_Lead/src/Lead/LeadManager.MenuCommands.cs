/*
 * Menu commands of the annotation manager: each one turns a menu choice, often passed as a string,
 * into calls on the active annotations control's automation or viewer, or on manager fields shared
 * between commands. Examples of that shared state are the save format, print document, interactive
 * mode, paint properties and the DPI flag. Most commands finish by calling
 * _mainWindow.UpdateCommands so the menus match the new state, and many show any exception through
 * Messager instead of letting it escape. Flip and Rotate switch DPI off, transform the image and
 * every annotation about the same image center, then restore DPI, and both refuse to run when a
 * decrypting object is present. Realize and RealizeToFile take a full copy of the image and the
 * dirty flags, burn the annotations in and save, then put the copy and flags back.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Resources;


using Leadtools;
using Leadtools.Annotations;
using Leadtools.WinForms;

using Leadtools.Demos;
using Lead.UI;

namespace Lead
{
    /// <summary>
    ///   Annotation demo manager
    /// </summary>
    public partial class LeadManager
    {
        #region Public Methods

        #region File Menu Methods

        /// <summary>
        ///     Show save format dialog
        /// </summary>
        public void SaveFormat()
        {
            // The dialog is seeded with the three current save settings, so it opens showing what
            // the next save will use.
            AnnotationsSaveFormatDialog dlg = new AnnotationsSaveFormatDialog(_resourceManager);
            dlg.SaveFormat = _saveFormat;
            dlg.TiffTags = _tiffTags;
            dlg.TagFormat = _tagFormat;
            // Only OK copies the edited values back; Cancel leaves the previous format, TIFF tag
            // flag and tag format untouched.
            if (dlg.ShowDialog(_mainWindow) == DialogResult.OK)
            {
                _saveFormat = dlg.SaveFormat;
                _tiffTags = dlg.TiffTags;
                _tagFormat = dlg.TagFormat;
            }
            // The menus are refreshed whatever the dialog result was.
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///    Prints annotations
        /// </summary>
        public void Print()
        {
            // A failed print shows its error.
            if (_printDocument != null)
            {
                try
                {
                    // Printing uses whatever PrinterSettings and PrintController are currently set
                    // on the shared _printDocument, which PrintWithPrinterSelecting and
                    // PrintPreview both change.
                    _printDocument.Print();
                }
                catch (Exception ex)
                {
                    Messager.ShowError(_mainWindow, ex);
                }
            }
        }

        /// <summary>
        ///    Prints annotations with printer selecting
        /// </summary>
        public void PrintWithPrinterSelecting()
        {
            PrintDialog dlg = new PrintDialog();
            if (dlg.ShowDialog(_mainWindow) == DialogResult.OK)
            {
                // The chosen settings stay on the shared document, so later plain Print calls also
                // go to this printer; Cancel leaves the earlier settings in place.
                _printDocument.PrinterSettings = dlg.PrinterSettings;
                // Print reuses the same error handling, so a failure after choosing a printer is
                // also shown as a message.
                Print();
            }
        }

        /// <summary>
        ///    Prints preview annotations
        /// </summary>
        public void PrintPreview()
        {
            if (_printDocument != null)
            {
                try
                {
                    PrintPreviewDialog dlg = new PrintPreviewDialog();
                    dlg.Document = _printDocument;
                    // mono's preview leaves its own controller on the document, and Print would
                    // then only draw another preview
                    PrintController controller = _printDocument.PrintController;
                    // ShowDialog blocks until the preview window closes, so the controller is put
                    // back only after the user is done with the preview.
                    dlg.ShowDialog(_mainWindow);
                    _printDocument.PrintController = controller;
                    dlg.Dispose();
                }
                catch (Exception ex)
                {
                    Messager.ShowError(_mainWindow, ex);
                }
            }
        }
        #endregion File Menu Methods

        #region Edit Menu Methods

        /// <summary>
        ///    Redos changes on the document
        /// </summary>
        public void Redo()
        {
            try
            {
                // Any exception here, including one from having no active control, is shown by the
                // catch, and the finally block still refreshes the menus.
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                ctrl.Automation.Redo();
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///    Undo's changes on the document
        /// </summary>
        public void Undo()
        {
            try
            {
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                ctrl.Automation.Undo();
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }
        /// <summary>
        ///    Paste the copied annotations
        /// </summary>
        public void Paste()
        {
            try
            {
                AnnotationsControl annCtrl = ActiveAnnotationsControl;
                // Unlike the other edit commands, paste skips the call quietly when no control is
                // active.
                if (annCtrl != null)
                {
                    annCtrl.Automation.Paste();
                }
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///    Cut the selected annotations
        /// </summary>
        public void Cut()
        {
            try
            {
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                // Copy must run before Delete so the selection is on the clipboard before it is
                // removed; in the other order nothing would be left to copy.
                ctrl.Automation.Copy();
                ctrl.Automation.Delete();
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///    Delets the selcted annotations
        /// </summary>
        public void Delete()
        {
            try
            {
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                ctrl.Automation.Delete();
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///    Copy the floater image or the selected annotations
        /// </summary>
        public void Copy()
        {
            try
            {
                AnnotationsControl ctrl = ActiveAnnotationsControl;

                // A floating image region takes priority over annotations; only when no floater
                // exists are the selected annotations copied instead.
                if (ctrl.Viewer.FloaterImage != null)
                    RasterClipboard.Copy(_mainWindow, ctrl.Viewer.FloaterImage, RasterClipboardCopyFlags.Empty | RasterClipboardCopyFlags.Dib | RasterClipboardCopyFlags.Palette | RasterClipboardCopyFlags.Region);
                else
                    ctrl.Automation.Copy();
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            finally
            {
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///     Select all the documents annotations
        /// </summary>
        public void SelectAll()
        {
            // There is no try/catch here, so an exception from the automation goes back to the
            // caller and the menu refresh below is skipped.
            AnnotationsControl ctrl = ActiveAnnotationsControl;
            ctrl.Automation.SelectAll();
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///     deselect all previously selcted annotations
        /// </summary>
        public void SelectNone()
        {
            AnnotationsControl ctrl = ActiveAnnotationsControl;
            ctrl.Automation.SelectNone();
            _mainWindow.UpdateCommands();
        }
        #endregion Edit Menu Methods

        #region View Menu Methods
        /// <summary>
        ///    Applies the selcted size mode
        /// </summary>
        /// <param name="mode"></param>
        public void SizeMode(string mode)
        {
            // With no active control the method returns early, without touching the viewer or
            // refreshing the menus.
            AnnotationsControl ctrl = ActiveAnnotationsControl;
            if (null == ctrl)
                return;

            // BeginUpdate and EndUpdate bracket the size-mode and zoom changes so the viewer
            // repaints once instead of after each step.
            ctrl.Viewer.BeginUpdate();
            switch (mode)
            {
                case "Normal":
                    // Normal keeps the current scale factor, unlike the fit modes below.
                    ctrl.Viewer.SizeMode = RasterPaintSizeMode.Normal;
                    break;

                case "Fit":
                    ctrl.Viewer.SizeMode = RasterPaintSizeMode.Fit;
                    // Setting Zoom to 100 goes through the Zoom setter's 100 case, which resets
                    // ScaleFactor to 1 and recenters, so each fit mode starts from an unscaled
                    // image; that setter also refreshes the menus.
                    Zoom = 100;
                    break;

                case "FitAlways":
                    ctrl.Viewer.SizeMode = RasterPaintSizeMode.FitAlways;
                    Zoom = 100;
                    break;

                case "FitWidth":
                    ctrl.Viewer.SizeMode = RasterPaintSizeMode.FitWidth;
                    Zoom = 100;
                    break;

                case "Stretch":
                    ctrl.Viewer.SizeMode = RasterPaintSizeMode.Stretch;
                    Zoom = 100;
                    break;

            }

            // An unknown mode string changes nothing, but the update bracket still closes and the
            // menus still refresh.
            ctrl.Viewer.EndUpdate();

            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///     Gets or Sets the zoom
        /// </summary>
        public int Zoom
        {
            get
            {
                // With no active control the getter reports 100.
                double zoom = 100;
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                if (ctrl != null)
                {
                    zoom = ctrl.Viewer.ScaleFactor;
                    zoom = zoom * 100;
                }
                // The cast truncates, so a scale factor of 1.44 reads as 144 and 0.8333 (one
                // zoom-out step) reads as 83.
                return (int)zoom;
            }
            set // if (value == -1) -->Zoom In      if (value == -2) -->Zoom Out
            {
                // Value codes: -1 and -2 step by a factor of 1.2, 100 means actual size, -3 opens
                // a dialog, and any other value is a percentage, e.g. 150 gives a scale factor of
                // 1.5.
                AnnotationsControl ctrl = ActiveAnnotationsControl;
                if (ctrl != null)
                {
                    // Get the center point of the viewer window
                    RasterImageViewer viewer = ctrl.Viewer;
                    // Intersecting the image's on-screen rectangle with the client area gives the
                    // visible part of the image; its middle is the point that stays fixed while
                    // zooming.
                    Rectangle rc = Rectangle.Intersect(viewer.PhysicalViewRectangle, viewer.ClientRectangle);
                    PointF pt = new PointF(rc.Left + rc.Width / 2, rc.Top + rc.Height / 2);

                    // Convert the point to a logical point
                    Transformer transformer = new Transformer(viewer.Transform);
                    // The center is turned into image coordinates so it still names the same image
                    // spot after the scale changes.
                    pt = transformer.PointToLogical(pt);

                    // Get new scale factor
                    double newscalefactor = viewer.ScaleFactor;
                    switch (value)
                    {
                        case -1:
                            {
                                // Starting from 1.0, one zoom-in gives 1.2, and a zoom-out gives
                                // about 0.833; repeated steps compound.
                                newscalefactor *= 1.2f;
                                break;
                            }
                        case -2:
                            {
                                newscalefactor /= 1.2f;
                                break;
                            }
                        // This gives the same factor as the default branch would (100 / 100 = 1).
                        case 100:
                            {
                                // 100% size mode
                                newscalefactor = 1;
                                break;
                            }
                        case -3:
                            {
                                //Custom zoom
                                Lead.AutomationDemo.ZoomDialog dlg = new Lead.AutomationDemo.ZoomDialog(_resourceManager);
                                // The dialog works in percent, and its limits come from the same
                                // minimum and maximum scale factors used for clamping below.
                                dlg.Value = (int)(newscalefactor * 100);
                                dlg.MinimumValue = (int)(_minimumScaleFactor * 100);
                                dlg.MaximumValue = (int)(_maximumScaleFactor * 100);
                                // If the dialog is cancelled, newscalefactor keeps the current
                                // factor, so the equality check below skips any change.
                                if (dlg.ShowDialog(_mainWindow) == DialogResult.OK)
                                    newscalefactor = dlg.Value / 100f;
                                dlg.Dispose();
                                break;
                            }
                        default:
                            {
                                newscalefactor = value / 100d;
                                break;
                            }
                    }

                    // Adjust the scale factor
                    newscalefactor = System.Math.Max(_minimumScaleFactor, System.Math.Min(_maximumScaleFactor, newscalefactor));

                    // Set the new scale factor
                    if (viewer.ScaleFactor != newscalefactor)
                    {
                        viewer.ScaleFactor = newscalefactor;

                        // Convert the point to a device point using the new scale factors
                        transformer = new Transformer(viewer.Transform);
                        pt = transformer.PointToPhysical(pt);

                        // Scroll the center point of the viewing window to the center
                        viewer.CenterAtPoint(Point.Round(pt));
                    }

                    // The menus refresh only when a control is active; with none, the setter does
                    // nothing at all.
                    _mainWindow.UpdateCommands();
                }
            }
        }

        /// <summary>
        ///     Apply the selcted interactive mode
        /// </summary>
        /// <param name="mode"></param>
        public void InteractiveMode(string mode)
        {
            // An unknown mode string keeps the previous _interactiveMode, which is still applied
            // to every viewer below.
            switch (mode)
            {
                case "None":
                    _interactiveMode = RasterViewerInteractiveMode.None;
                    break;
                case "MagnifyGlass":
                    _interactiveMode = RasterViewerInteractiveMode.MagnifyGlass;
                    break;
                case "Pan":
                    _interactiveMode = RasterViewerInteractiveMode.Pan;
                    break;
            }

            // The mode goes to every automation's viewer, not just the active one, so all open
            // documents behave alike.
            foreach (AnnAutomation automation in _automationManager.Automations)
            {
                automation.Viewer.InteractiveMode = _interactiveMode;
                // Only Pan sets a cursor here; the other modes leave each viewer's cursor as it
                // is.
                if (_interactiveMode == RasterViewerInteractiveMode.Pan)
                {
                    automation.Viewer.Cursor = Cursors.Hand;
                }
            }

            _mainWindow.UpdateCommands();
        }

        #endregion View Menu Methods

        #region Tools Menu Methods

        /// <summary>
        ///     Shows the Paint Properties Dialog
        /// </summary>
        public void PaintProperties()
        {
            PaintPropertiesDialog dlg = new PaintPropertiesDialog(_resourceManager);
            dlg.PaintProperties = _paintProperties;
            // Changes reach the manager only through the Apply event: each Apply stores the
            // properties and pushes them to the active viewer, and the dialog result is not read
            // after ShowDialog.
            dlg.Apply += delegate(Object sender, EventArgs e)
                             {
                                 _paintProperties = dlg.PaintProperties;
                                 AnnotationsControl annCtrl = ActiveAnnotationsControl;
                                 if (annCtrl != null)
                                     annCtrl.Viewer.PaintProperties = _paintProperties;
                             };
            dlg.ShowDialog(_mainWindow);

            _mainWindow.UpdateCommands();
        }

        #endregion Tools Menu Methods

        #region Object Properties
        /// <summary>
        ///     Use DPI menu pression
        /// </summary>
        public void UseDpi()
        {
            AnnotationsControl ctrl = ActiveAnnotationsControl;
            if (ctrl != null)
            {
                // The new value is read back from the viewer into _useDpi so the shared field
                // matches what the active viewer now uses.
                ctrl.Viewer.UseDpi = !ctrl.Viewer.UseDpi;
                _useDpi = ctrl.Viewer.UseDpi;
                _mainWindow.UpdateCommands();
            }
        }

        /// <summary>
        ///     Flips the image and all the annotations in the container
        /// </summary>
        /// <param name="orienatation">Whether to flip the image and the annotations horziontally or vertically</param>
        public void Flip(string orienatation)
        {
            bool horizontal;

            // The caption is compared with the localized text of the horizontal button, so any
            // other string, including the vertical caption, flips vertically.
            if (orienatation.Equals(_mainWindow.localizedString1("MainForm_btnViewFlipHorizontal")))
                horizontal = true;
            else
                horizontal = false;

            try
            {
                // The using block disposes the WaitCursor even when an exception leaves the block.
                using (new WaitCursor())
                {
                    AnnotationsControl ctrl = ActiveAnnotationsControl;
                    // We need to turn off DPI for this all to work
                    bool origuseDpi = ctrl.Automation.Viewer.UseDpi;
                    ctrl.Automation.Viewer.UseDpi = false;
                    // Flip the image and all the annotations in the container
                    FlipImageAndAnnotations(horizontal, ctrl.Automation.Container, ctrl.Automation.Viewer);
                    // Set origuseDPI to original
                    ctrl.Automation.Viewer.UseDpi = origuseDpi;
                    // After the flip, the viewer control is moved to the front of its parent's
                    // z-order.
                    ctrl.Automation.Viewer.BringToFront();
                }
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }

            _mainWindow.UpdateCommands();

        }

        /// <summary>
        /// Mirrors the image and every top-level annotation about the image center, unless
        /// IsDecryptorPresent finds a decrypting object, in which case only a warning is shown and
        /// nothing changes.
        /// </summary>
        private void FlipImageAndAnnotations(bool horizontal, AnnContainer container, RasterImageViewer viewer)
        {
            // We don't need to waste time here to flip annotations containing decryptors, by
            // the time we flip them back they will have garbage, tell the client 
            // to fix it.
            bool bDecryptorPresent = IsDecryptorPresent(container);
            // The check runs before any change, so a refused flip leaves both the image and the
            // annotations as they were.
            if (bDecryptorPresent)
            {

                MessageBox.Show(_resourceManager.GetString("LeadManager_FlipImageAndAnnotationsDecryptorPresentWarningText"),
                                _resourceManager.GetString("LeadManager_FlipImageAndAnnotationsDecryptorPresentWarningCaption"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
            }
            else
            {


                // Find the image center
                AnnPoint center = new AnnPoint(viewer.Image.ImageWidth / 2, viewer.Image.ImageHeight / 2, AnnUnit.Pixel);

                // Flip the image
                viewer.Image.FlipViewPerspective(horizontal);

                // Calculate the horizontal and vertical scale factor
                float m11 = horizontal ? -1 : 1;
                // A horizontal flip scales by (-1, 1) and a vertical one by (1, -1); with center x
                // 320, an annotation point at x 100 maps to 320 - (100 - 320) = 540, matching
                // where the flipped image pixel moved.
                float m22 = horizontal ? 1 : -1;

                // Scale each annotation
                foreach (AnnObject obj in container.Objects)
                    obj.Scale(m11, m22, center);
            }
        }

        /// <summary>
        /// Scans the container's top-level objects and the direct children of each group; groups
        /// nested inside groups are not searched. An empty container returns false, and the scan
        /// stops at the first match.
        /// </summary>
        private bool IsDecryptorPresent(AnnContainer container)
        {
            foreach (AnnObject obj in container.Objects)
            {
                // A group is checked only through its children; the group object itself is not
                // passed to IsDecryptor.
                if (obj is AnnGroupObject)
                {
                    AnnGroupObject groupObj = (AnnGroupObject)obj;
                    foreach (AnnObject ann in groupObj.Objects)
                    {
                        // A group obj can containg encryptors if it was loaded from an
                        // annotations document. 
                        if (IsDecryptor(ann))
                        {
                            return true;
                        }
                    }

                }
                else
                {
                    if (IsDecryptor(obj))
                    {
                        return true;
                    }
                }

            }
            return false;
        }

        /// <summary>
        /// True only for an AnnEncryptObject whose Encryptor flag is false; any other object type,
        /// and any encrypt object with Encryptor set, gives false.
        /// </summary>
        private bool IsDecryptor(AnnObject obj)
        {
            var result = false;
            if (obj is AnnEncryptObject)
            {
                var encObj = ((AnnEncryptObject)obj);
                if (encObj != null)
                {
                    if (!encObj.Encryptor)
                    {
                        result = true;
                    }
                }
            }
            return result;
        }

        /// <summary>
        ///     Rotate the image and all the annotations in the container
        /// </summary>
        /// <param name="degree">Number of degrees to rotate</param>
        public void Rotate(string degree)
        {
            int angle = 0;
            try
            {
                // int.Parse throws on a non-numeric string; the catch below shows that error and
                // nothing is rotated.
                angle = int.Parse(degree);
                using (new WaitCursor())
                {
                    AnnotationsControl ctrl = ActiveAnnotationsControl;
                    // We need to turn off DPI for this all to work
                    bool origuseDpi = ctrl.Automation.Viewer.UseDpi;
                    // DPI stays off for the rotation and is restored right after it, as in Flip.
                    ctrl.Automation.Viewer.UseDpi = false;
                    // Rotate the image and all the annotations in the container
                    RotateImageAndAnnotations(angle, ctrl.Automation.Container, ctrl.Automation.Viewer);
                    // Set origuseDPI to original
                    ctrl.Automation.Viewer.UseDpi = origuseDpi;
                }
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        /// Rotates the image and every top-level annotation by the same angle about the image
        /// center, then shifts the annotations so they line up with the rotated image's new origin;
        /// decrypting objects block it with a warning, as in the flip.
        /// </summary>
        private void RotateImageAndAnnotations(int angle, AnnContainer container, RasterImageViewer viewer)
        {
            // We don't need to waste time here to rotate annotations containing decryptors, by
            // the time we rotate them back they will have garbage, tell the client 
            // to fix it.
            bool bDecryptorPresent = IsDecryptorPresent(container);
            if (bDecryptorPresent)
            {
                MessageBox.Show(_resourceManager.GetString("LeadManager_RotateImageAndAnnotationsDecryptorPresentWarningText"),
                                _resourceManager.GetString("LeadManager_RotateImageAndAnnotationsDecryptorPresentWarningCaption"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
            }
            else
            {
                // Normalize angle to 0-360
                angle %= 360;
                if (angle == 0)
                    return;

                // Calculate bounds of image after rotation
                PointF[] pts = new PointF[4] {
				                                 new PointF(0, 0),
				                                 new PointF(viewer.Image.ImageWidth, 0),
				                                 new PointF(viewer.Image.ImageWidth, viewer.Image.ImageHeight),
				                                 new PointF(0, viewer.Image.ImageHeight) };
                PointF center = new PointF(viewer.Image.ImageWidth / 2, viewer.Image.ImageHeight / 2);
                using (Matrix m = new Matrix())
                {
                    // For a 200x100 image turned 90 degrees about (100, 50), the corners land at
                    // (150, -50), (150, 150), (50, 150) and (50, -50).
                    m.RotateAt(angle, center);
                    m.TransformPoints(pts);
                }

                float minx = pts[0].X;
                float miny = pts[0].Y;

                // Only the minimum x and y are needed; in the 90-degree example they are 50 and
                // -50.
                for (int i = 1; i < pts.Length; i++)
                {
                    if (pts[i].X < minx)
                        minx = pts[i].X;
                    if (pts[i].Y < miny)
                        miny = pts[i].Y;
                }

                // We need to translate the annotations
                float dx = -minx;
                // The offsets move the rotated box to start at (0, 0); in the example dx = -50 and
                // dy = 50, so the box becomes 100 wide and 200 tall, matching the rotated image.
                float dy = -miny;

                // Rotate the image
                viewer.Image.RotateViewPerspective(angle);

                // Rotate each annotation in the container
                AnnPoint ctr = new AnnPoint(center, AnnUnit.Pixel);

                foreach (AnnObject obj in container.Objects)
                {
                    obj.Rotate(angle, ctr);

                    // The translation is skipped when both offsets are zero, such as 180 degrees
                    // on an image with even width and height, where the rotated box already starts
                    // at the origin.
                    if (dx != 0 || dy != 0)
                        obj.Translate(dx, dy);
                }

                // make sure the container size is set too
                container.Bounds = new AnnRectangle(0, 0, viewer.Image.ImageWidth, viewer.Image.ImageHeight);
            }
        }
        #endregion Object Properties

        #region UserMode
        /// <summary>
        ///    Select user mode run or designe
        /// </summary>
        /// <param name="mode"></param>
        public void UserMode(string mode)
        {
            // The mode is set on the shared automation manager; an unknown string leaves it
            // unchanged but still refreshes the menus.
            switch (mode)
            {
                case "Run":
                    _automationManager.UserMode = AnnUserMode.Run;
                    break;
                case "Design":
                    _automationManager.UserMode = AnnUserMode.Design;
                    break;
            }
            _mainWindow.UpdateCommands();
        }
        #endregion UserMode

        /// <summary>
        ///    Change the cutrret object 
        /// </summary>
        /// <param name="currObj"></param>
        public void CurrentObject(string currObj)
        {
            // The flag is cleared first, so only the Polygon and Freehand choices leave it set.
            isSemiCustomAnnObject = false;
            switch (currObj)
            {
                case "Select":
                    // Select uses the manager's named constant, while the other tools use fixed
                    // numeric ids or values of CustomObjects; an unknown string keeps the previous
                    // tool.
                    _automationManager.CurrentObjectId = AnnAutomationManager.SelectObjectId;
                    break;
                case "Pointer":
                    _automationManager.CurrentObjectId = -9;
                    break;
                case "Line":
                    _automationManager.CurrentObjectId = -2;
                    break;
                case "ClosedCurve":
                    _automationManager.CurrentObjectId = -8;
                    break;
                case "Curve":
                    _automationManager.CurrentObjectId = -7;
                    break;
                case "Polyline":
                    _automationManager.CurrentObjectId = -5;
                    break;
                case "Rectangle":
                    _automationManager.CurrentObjectId = -3;
                    break;
                case "TextPointer":
                    _automationManager.CurrentObjectId = -14;
                    break;
                case "Text":
                    _automationManager.CurrentObjectId = -12;
                    break;
                case "Ellipse":
                    _automationManager.CurrentObjectId = (int)CustomObjects.Ellipse;
                    break;
                case "Polygon":
                    isSemiCustomAnnObject = true;
                    _automationManager.CurrentObjectId = -6;
                    break;
                case "Freehand":
                    isSemiCustomAnnObject = true;
                    _automationManager.CurrentObjectId = -10;
                    break;
                case "Protractor":
                    _automationManager.CurrentObjectId = -24;
                    break;
                case "Ruler":
                    _automationManager.CurrentObjectId = -22;
                    break;
                case "PolyRuler":
                    _automationManager.CurrentObjectId = -23;
                    break;
                case "P3Circle":
                    _automationManager.CurrentObjectId = (int)CustomObjects.P3Circle;
                    break;
                case "TwoP3Circle":
                    _automationManager.CurrentObjectId = (int)CustomObjects.TwoP3Circle;
                    break;
                case "PointLine":
                    _automationManager.CurrentObjectId = (int)CustomObjects.PointLine;
                    break;
                case "TwoLine":
                    _automationManager.CurrentObjectId = (int)CustomObjects.TwoLine;
                    break;

            }
            int x = getActiveDpi();
        }

        /// <summary>
        ///    Realize the selected images annotations
        /// </summary>
        public void Realize()
        {
            try
            {
                AnnotationsControl annCtrl = ActiveAnnotationsControl;
                // CloneAll copies the whole image before Realize burns the annotations into it, so
                // the unburned image can be put back afterwards.
                RasterImage rastCurImage = annCtrl.Viewer.Image;
                RasterImage cloneImage = rastCurImage.CloneAll();
                // Saving the copy marks the document saved: its own changes stay unsaved.
                bool objectsDirty = annCtrl.Automation.ObjectsDirty, imageDirty = annCtrl.Automation.ImageDirty;
                annCtrl.Automation.Realize();

                string oldFileName = annCtrl.Text, imageFileName = annCtrl.ImageFileName;
                // A name shorter than two characters is treated as missing, and the control's
                // caption is used instead.
                string curFileName = getImageFileName();

                if (curFileName.Length < 2)
                    curFileName = annCtrl.Text;

                // change file name
                string sExt = Path.GetExtension(curFileName);
                curFileName = Path.GetFileNameWithoutExtension(curFileName);
                curFileName = curFileName + "-ren";
                curFileName = Path.ChangeExtension(curFileName, sExt);

                SaveAsNew(true, false, curFileName, false);    // the file will be loaded
                annCtrl.Text = curFileName;     // fix new file name bug

                //restore originals
                annCtrl.Viewer.Image = cloneImage;
                annCtrl.Text = oldFileName;
                annCtrl.ImageFileName = imageFileName;
                annCtrl.Automation.ObjectsDirty = objectsDirty;
                annCtrl.Automation.ImageDirty = imageDirty;
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }

            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///    Saves the realized image and annotations into the specified file
        /// </summary>
        /// <param name="fileName">File name to which to save</param>
        /// <param name="rasterImageFormat">File Format to create in</param>
        public void RealizeToFile(string fileName, RasterImageFormat rasterImageFormat)
        {
            try
            {
                AnnotationsControl annCtrl = ActiveAnnotationsControl;
                RasterImage rastCurImage = annCtrl.Viewer.Image;
                // Same snapshot pattern as Realize: a full image copy and both dirty flags are
                // kept so the document can be restored after saving.
                RasterImage cloneImage = rastCurImage.CloneAll();
                bool objectsDirty = annCtrl.Automation.ObjectsDirty, imageDirty = annCtrl.Automation.ImageDirty;

                annCtrl.Automation.Realize();
                // The image is marked dirty after the burn-in, before the save runs.
                annCtrl.Automation.ImageDirty = true;

                string oldFileName = annCtrl.Text, imageFileName = annCtrl.ImageFileName;

                // The realized image is written to the given file and format through the main
                // window's save routine.
                _mainWindow.saveThere(fileName, rasterImageFormat, 95, false, false);
                
                // The caption, file and image are restored only after this pause, which runs on the
                // UI thread and blocks it for half a second.
                System.Threading.Thread.Sleep(500);
                annCtrl.Text = oldFileName;
                annCtrl.ImageFileName = imageFileName;

                //restore annCtrl.Viewer.Image;
                annCtrl.Viewer.Image = cloneImage;
                // The dirty flags are restored last, so the save and image swap above don't leave
                // the document marked as changed.
                annCtrl.Automation.ObjectsDirty = objectsDirty;
                annCtrl.Automation.ImageDirty = imageDirty;
            }
            catch (Exception ex)
            {
                Messager.ShowError(_mainWindow, ex);
            }

            _mainWindow.UpdateCommands();
        }

        #region Arange Menu Method

        /// <summary>
        ///    Aligns the annotation object in the collection
        /// </summary>
        /// <param name="align"></param>
        public void Align(string align)
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;
            // The two Bring cases share one automation call and differ only in its argument, and
            // likewise the two Send cases; an unknown string moves nothing but still refreshes the
            // menus.
            switch (align)
            {
                case "BringToFront":
                    annCtrl.Automation.BringToFront(false);
                    break;
                case "SendToBack":
                    annCtrl.Automation.SendToBack(false);
                    break;
                case "BringToFirst":
                    annCtrl.Automation.BringToFront(true);
                    break;
                case "SendToLast":
                    annCtrl.Automation.SendToBack(true);
                    break;
            }
            _mainWindow.UpdateCommands();
        }
        /// <summary>
        ///    Flips the selected annotation object
        /// </summary>
        /// <param name="orientation"></param>
        public void FlipAnn(string orientation)
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;
            // As in Flip, only the horizontal button's localized caption selects a horizontal
            // flip; any other string flips vertically, and the image itself is not touched.
            if (orientation == _mainWindow.localizedString1("MainForm_btnFlipAnnHorizontal"))
            {
                annCtrl.Automation.Flip(true);
            }
            else
            {
                annCtrl.Automation.Flip(false);
            }
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///    Group the annotation objects in one obj
        /// </summary>
        /// <param name="group"></param>
        public void Group(string group)
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;
            // Unknown strings do nothing apart from the menu refresh.
            switch (group)
            {
                case "Group":
                    annCtrl.Automation.Group();
                    break;
                case "Ungroup":
                    annCtrl.Automation.Ungroup();
                    break;
            }
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///    Locks the currrnt annotations from any changes
        /// </summary>
        /// <param name="loc"></param>
        public void Lock(string loc)
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;
            // Unknown strings leave the lock state unchanged; the menus refresh either way.
            switch (loc)
            {
                case "Lock":
                    annCtrl.Automation.Lock();
                    break;
                case "Unlock":
                    annCtrl.Automation.Unlock();
                    break;
            }
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///     Rest annotation rotation point
        /// </summary>
        public void ResetRotatePoints()
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;
            // This is handed straight to the active automation, with no error handling here.
            annCtrl.Automation.ResetRotatePoints();
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        ///     Toggle annotaion rotating functionality
        /// </summary>
        public bool RotateMode
        {
            get
            {
                // Both accessors read or write the active automation's Rotate flag directly, so
                // the value follows whichever document is active; only the setter refreshes the
                // menus.
                AnnotationsControl annCtrl = ActiveAnnotationsControl;
                return annCtrl.Automation.Rotate;
            }
            set
            {
                AnnotationsControl annCtrl = ActiveAnnotationsControl;
                annCtrl.Automation.Rotate = value;
                _mainWindow.UpdateCommands();
            }
        }
        #endregion Arange Menu Method


        #region Properties Menu Method
        /// <summary>
        ///    Shows the properties of the selected annotation object
        /// </summary>
        public void Properties()
        {
            AnnotationsControl annCtrl = ActiveAnnotationsControl;


            // The properties dialog is shown through the active automation, and the menus refresh
            // after it closes.
            annCtrl.Automation.ShowObjectPropertiesDialog();
            _mainWindow.UpdateCommands();
        }
        #endregion Properties Menu Method

        #endregion Public Methods
    }
}
