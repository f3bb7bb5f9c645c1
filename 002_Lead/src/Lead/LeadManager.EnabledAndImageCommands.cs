/*
 * Decides which menu and sidebar commands are enabled or checked, and runs the region, resize and
 * image-information commands on the active annotations control. CheckEnabled turns a command name
 * into a tri-state answer, read from the control's automation, its viewer and _automationManager.
 * Region and its helpers set the viewer's region-creation mode, or merge or drop the viewer's
 * floater, and after a merge or drop they call _mainWindow.UpdateCommands. Resize builds an
 * IRasterCommand from a dialog and passes it to RunCommand. RunCommand aims the command through
 * ImageToRun at the visible floater or else the viewer image, backs the target up so a cancel can
 * be rolled back, and then re-centres the floater.
 */
using System;
using System.Text;
using MainDemo;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using System.Xml.XPath;
using System.IO;
using Leadtools;
using Leadtools.Demos;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Core;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing.Effects;
using Leadtools.Codecs;
using Leadtools.Annotations;
using Leadtools.WinForms;

namespace Lead
{
   public partial class LeadManager
   {
	////////////////////////////////#############Main Menu#######################///////////////////////////////////	
      public bool? CheckEnabled(string name)
      {
         // The active control is read once, and every case below reads from that same instance.
         // The result depends only on the name and the current state, so the same name can be
         // asked again at any time without side effects.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         bool isChecked = false;
         bool enabled = false;

         // With no active annotations control, only Open and SaveFormat are enabled. Every other
         // name returns null.
         if (annControl != null)
         {
            // The object being edited is read once, before the switch. Only the font and colour
            // cases use it, and for each of them a null obj means the item stays disabled and
            // unchecked.
            AnnObject obj = annControl.Automation.CurrentEditObject;
            switch (name)
            {
               #region "Main Menu"
               #region "File Menu"
               case "Open":
                  enabled = true;
                  break;

               case "Save":
                  // Save becomes available as soon as either the image pixels or the annotation
                  // objects have changed. Example: moving an annotation sets ObjectsDirty, so Save
                  // turns on even though the image itself is unchanged.
                  enabled = (annControl.Automation.ImageDirty || annControl.Automation.ObjectsDirty);
                  break;

               case "SaveAs":
                  enabled = true;
                  break;

               case "SaveFormat":
                  enabled = true;
                  break;

               case "Print":
                  // Print and Print Preview both depend only on whether _printDocument has been
                  // created. The image and annotation state play no part.
                  enabled = (_printDocument != null);
                  break;

               case "PrintPreview":
                  enabled = (_printDocument != null);
                  break;

               case "Undo":
                  enabled = annControl.Automation.CanUndo;
                  break;

               case "Redo":
                  enabled = annControl.Automation.CanRedo;
                  break;

               case "Paste":
                  // Paste is offered for annotation data the automation can paste, or for a
                  // floater image in the viewer. Either source alone is enough.
                  enabled = (annControl.Automation.CanPaste || annControl.Viewer.FloaterImage != null);
                  break;

               case "PasteNewImage":
                  // Pasting as a new image checks the raster clipboard rather than the annotation
                  // clipboard. A floater in the viewer also enables it.
                  enabled = (RasterClipboard.IsReady || annControl.Viewer.FloaterImage != null);
                  break;

               case "Cut":
                  // Cut looks only at the annotation automation, whereas Copy below also accepts a
                  // floater image. A floater alone therefore enables Copy but not Cut.
                  enabled = annControl.Automation.CanCopy;
                  break;

               case "Copy":
                  enabled = (annControl.Automation.CanCopy || annControl.Viewer.FloaterImage != null);
                  break;

               case "Delete":
                  enabled = annControl.Automation.CanDelete;
                  break;

               case "SelectAll":
                  enabled = annControl.Automation.CanSelectAll;
                  break;

               case "SelectNone":
                  enabled = annControl.Automation.CanSelectNone;
                  break;
               #endregion // "File Menu"

               #region "View Menu"
               case "SizeModeFit":
                  enabled = true;
                  // The five size-mode items are always enabled, and each one is checked when it
                  // matches the viewer's SizeMode. Exactly one of them shows as checked at a time,
                  // which gives radio-button behaviour.
                  isChecked = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Fit);
                  break;

               case "SizeModeStretch":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Stretch);
                  break;

               case "SizeModeFitAlways":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.FitAlways);
                  break;

               case "SizeModeFitWidth":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.FitWidth);
                  break;

               case "SizeModeNormal":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Normal);
                  break;

               case "Zoom":
                  // Zoom is enabled only in Normal size mode.
                  enabled = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Normal);
                  break;

               case "InteractiveModeNone":
                  enabled = true;
                  // The interactive-mode items follow the same pattern: always enabled, checked by
                  // equality with the viewer's InteractiveMode. In RegionCreate mode none of these
                  // three is checked; the Region items below show the check instead.
                  isChecked = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.None);
                  break;

               case "InteractiveModeMagnifyGlass":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.MagnifyGlass);
                  break;

               case "InteractiveModePan":
                  enabled = true;
                  isChecked = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.Pan);
                  break;

               case "PaintProperties":
                  enabled = true;
                  break;

               case "UseDpi":
                  enabled = true;
                  // UseDpi reports the viewer's current UseDpi flag directly as the check state.
                  isChecked = annControl.Automation.Viewer.UseDpi;
                  break;
               #endregion // "View Menu"

               #region "Image Menu"
               case "Flip":
                  enabled = true;
                  break;

               case "Rotate":
                  enabled = true;
                  break;
               #endregion // "Image Menu"

               #region "Annotations Menu"
               case "UserModeDesign":
                  enabled = true;
                  // The user mode is read from _automationManager and not from the control's
                  // automation. The Design and Run items therefore reflect that manager's setting.
                  isChecked = (_automationManager.UserMode == AnnUserMode.Design);
                  break;

               case "UserModeRun":
                  enabled = true;
                  isChecked = (_automationManager.UserMode == AnnUserMode.Run);
                  break;

               case "Realize":
                  enabled = true;
                  break;

               case "BringToFront":
                  enabled = annControl.Automation.CanBringToFront;
                  break;

               case "SendToBack":
                  enabled = annControl.Automation.CanSendToBack;
                  break;

               case "BringToFirst":
                  enabled = annControl.Automation.CanBringToFirst;
                  break;

               case "SendToLast":
                  enabled = annControl.Automation.CanSendToLast;
                  break;

               case "FlipAnn":
                  // Flipping annotations and the properties dialog are available only in Design
                  // mode, whatever the automation reports.
                  enabled = ((_automationManager.UserMode == AnnUserMode.Design) ? annControl.Automation.CanFlip : false);
                  break;

               case "Group":
                  enabled = annControl.Automation.CanGroup;
                  break;

               case "Ungroup":
                  enabled = annControl.Automation.CanUngroup;
                  break;

               case "Lock":
                  enabled = annControl.Automation.CanLock;
                  break;

               case "Unlock":
                  enabled = annControl.Automation.CanUnlock;
                  break;

               case "ResetRotatePoints":
                  enabled = annControl.Automation.CanResetRotatePoints;
                  break;

               case "RotateMode":
                  enabled = true;
                  // RotateMode mirrors the automation's Rotate flag. AntiAlias below mirrors this
                  // class's own AntiAlias property.
                  isChecked = annControl.Automation.Rotate;
                  break;

               case "AntiAlias":
                  enabled = true;
                  isChecked = AntiAlias;
                  break;

               case "Properties":
                  enabled = ((_automationManager.UserMode == AnnUserMode.Design) ? annControl.Automation.CanShowObjectPropertiesDialog : false);
                  break;
               #endregion // "Annotations Menu"

               #region "Tools Menu"
               // Enabled when the image has a region or when a floater exists and is visible. This
               // matches the two cases that CombineFloater handles.
               case "RegionNone":
                  enabled = (annControl.Viewer.Image.HasRegion || (annControl.Viewer.FloaterImage != null ? annControl.Viewer.FloaterVisible : false));
                  break;

               case "RegionRectangle":
                  enabled = true;
                  // A region shape is checked only while the viewer is in RegionCreate mode and
                  // the region type matches. Example: RegionCreate with Ellipse checks
                  // RegionEllipse and leaves Rectangle and Freehand unchecked, while Pan mode
                  // leaves all three unchecked. The Region method sets exactly these two viewer
                  // properties.
                  isChecked = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Rectangle) : false);
                  break;

               case "RegionEllipse":
                  enabled = true;
                  isChecked = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Ellipse) : false);
                  break;

               case "RegionFreehand":
                  enabled = true;
                  isChecked = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Freehand) : false);
                  break;

               case "RegionCancel":
                  enabled = true;
                  break;

               case "Resize":
                  enabled = true;
                  break;
               #endregion // "Tools Menu"

               #region "PageMenu"
               case "Info":
                  enabled = true;
                  break;
               #endregion // "PageMenu"
               #endregion // "Main Menu"

               #region "Sidebar"
               #region "Effects"
               // Every effect in this group is enabled whenever a control is active, whatever the
               // image or selection. Only the absence of a control, handled in the else branch,
               // disables them.
               case "MotionBlur":
                  enabled = true;
                  break;

               case "AntiAliasE":
                  enabled = true;
                  break;

               case "Average":
                  enabled = true;
                  break;

               case "Sharpen":
                  enabled = true;
                  break;

               case "UnsharpMask":
                  enabled = true;
                  break;

               case "AutoBinarize":
                  enabled = true;
                  break;

               case "Invert":
                  enabled = true;
                  break;

               case "GrayScale":
                  enabled = true;
                  break;

               case "IntensityDetect":
                  enabled = true;
                  break;

               case "Solarize":
                  enabled = true;
                  break;

               case "Posterize":
                  enabled = true;
                  break;

               case "Brightness":
                  enabled = true;
                  break;

               case "Contrast":
                  enabled = true;
                  break;

               case "Hue":
                  enabled = true;
                  break;

               case "AddNoise":
                  enabled = true;
                  break;

               case "Saturation":
                  enabled = true;
                  break;

               case "Gamma":
                  enabled = true;
                  break;

               case "BalanceColors":
                  enabled = true;
                  break;

               case "Halftone":
                  enabled = true;
                  break;

               case "ColorResolution":
                  enabled = true;
                  break;

               case "GrayScaleFactor":
                  enabled = true;
                  break;

               case "Equalize":
                  enabled = true;
                  break;

               case "StretchIntensity":
                  enabled = true;
                  break;

               case "HistogramContrast":
                  enabled = true;
                  break;

               case "NoiseMedian":
                  enabled = true;
                  break;

               case "NoiseMax":
                  enabled = true;
                  break;

               case "NoiseMin":
                  enabled = true;
                  break;

               case "Fill":
                  enabled = true;
                  break;

               case "UniqueColors":
                  enabled = true;
                  break;

               case "SwapColors":
                  enabled = true;
                  break;

               case "Crop":
                  enabled = true;
                  break;

               case "RemapIntensity":
                  enabled = true;
                  break;

               #endregion //"Effects"

               #region "Annotation tools"
               #region "CurrentObject"
               // Each tool is enabled only in Design mode. It is checked when the automation
               // manager's current object id equals the id in that case. Ids are compared
               // directly, with negative values for built-in objects and 1000 and up for the
               // others, so each case must use a unique id.
               case "CurrentObjectSelect":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -1);
                  break;

               case "CurrentObjectPointer":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -9);
                  break;

               case "CurrentObjectLine":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -2);
                  break;

               case "CurrentObjectClosedCurve":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -8);
                  break;

               case "CurrentObjectCurve":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -7);
                  break;

               case "CurrentObjectPolyline":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -5);
                  break;

               case "CurrentObjectRectangle":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -3);
                  break;

               case "CurrentObjectTextPointer":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -14);
                  break;

               case "CurrentObjectText":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -12);
                  break;

               case "CurrentObjectEllipse":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  // Ellipse is matched with 1004 rather than a negative id, so it sits in the same
                  // numbering range as the circle and line tools below.
                  isChecked = (_automationManager.CurrentObjectId == 1004);
                  break;

               case "CurrentObjectPolygon":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -6);
                  break;

               case "CurrentObjectFreehand":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -10);
                  break;

               case "CurrentObjectProtractor":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -24);
                  break;

               case "CurrentObjectRuler":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -22);
                  break;
               case "CurrentObjectPolyRuler":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == -23);
                  break;

               case "CurrentObjectP3Circle":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == 1000);
                  break;

               case "CurrentObjectTwoP3Circle":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == 1001);
                  break;

               case "CurrentObjectPointLine":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == 1002);
                  break;

               case "CurrentObjectTwoLine":
                  enabled = (_automationManager.UserMode == AnnUserMode.Design);
                  isChecked = (_automationManager.CurrentObjectId == 1003);
                  break;
               #endregion
               #region "Font"
               case "FontFamily":
                  // Font family and size need only a selected object. Unlike the style cases
                  // below, they do not check SupportsFont.
                  enabled = (obj != null);
                  break;

               case "FontSize":
                  enabled = (obj != null);
                  break;

               // Bold is enabled only when the font family has a Regular style. Italic, underline
               // and strikeout are always enabled while an object is selected. For objects without
               // font support, the name font is read inside a try block, so any failure leaves the
               // item disabled and unchecked.
               case "FontBold":
                  if (obj != null)
                  {
                     // SupportsFont decides which font is read. Objects with font support use
                     // their Font, and all others fall back to their NameFont.
                     if (((AnnDrawable)obj).SupportsFont)
                     {
                        System.Drawing.FontFamily fontfamily = new System.Drawing.FontFamily(((AnnDrawable)obj).Font.FamilyName);
                        enabled = fontfamily.IsStyleAvailable(System.Drawing.FontStyle.Regular);
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        // A style counts as on when its bit is set in the Style flags. Example:
                        // Style = Bold | Italic masked with Bold gives Bold, so FontBold is
                        // checked, and masked with Underline gives zero, so FontUnderline is not.
                        isChecked = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Bold) == System.Drawing.FontStyle.Bold);
                     }
                     else
                     {
                        try
                        {
                           System.Drawing.FontFamily fontfamily = new System.Drawing.FontFamily(obj.NameFont.FamilyName);
                           enabled = fontfamily.IsStyleAvailable(System.Drawing.FontStyle.Regular);
                           AnnFont sfont = obj.NameFont;
                           isChecked = ((obj.NameFont.Style & System.Drawing.FontStyle.Bold) == System.Drawing.FontStyle.Bold);
                        }
                        catch (System.Exception)
                        {
                           //Don't tell me about it
                        }
                     }
                  }
                  break;

               case "FontItalic":
                  if (obj != null)
                  {
                     if (((AnnDrawable)obj).SupportsFont)
                     {
                        enabled = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        isChecked = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic);
                     }
                     else
                     {
                        try
                        {
                           enabled = true;
                           AnnFont sfont = obj.NameFont;
                           isChecked = ((obj.NameFont.Style & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic);
                        }
                        catch (System.Exception)
                        {
                           //Don't tell me about it
                        }
                     }
                  }
                  break;

               case "FontUnderline":
                  if (obj != null)
                  {
                     if (((AnnDrawable)obj).SupportsFont)
                     {
                        enabled = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        isChecked = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Underline) == System.Drawing.FontStyle.Underline);
                     }
                     else
                     {
                        try
                        {
                           enabled = true;
                           AnnFont sfont = obj.NameFont;
                           isChecked = ((obj.NameFont.Style & System.Drawing.FontStyle.Underline) == System.Drawing.FontStyle.Underline);
                        }
                        catch (System.Exception)
                        {
                           //Don't tell me about it
                        }
                     }
                  }
                  break;

               case "FontStrikeout":
                  if (obj != null)
                  {
                     if (((AnnDrawable)obj).SupportsFont)
                     {
                        enabled = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        isChecked = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Strikeout) == System.Drawing.FontStyle.Strikeout);
                     }
                     else
                     {
                        try
                        {
                           enabled = true;
                           AnnFont sfont = obj.NameFont;
                           isChecked = ((obj.NameFont.Style & System.Drawing.FontStyle.Strikeout) == System.Drawing.FontStyle.Strikeout);
                        }
                        catch (System.Exception)
                        {
                           //Don't tell me about it
                        }
                     }
                  }
                  break;
               #endregion
               #region "Misc more"
               case "Send":
                  enabled = true;
                  break;

               case "TextColor":
                  // The three colour items each follow a different capability of the selected
                  // object: font for text colour, brush for fill and pen for line. With nothing
                  // selected, all three are disabled.
                  enabled = (obj != null ? ((AnnDrawable)obj).SupportsFont : false);
                  break;

               case "FillColor":
                  enabled = (obj != null ? ((AnnDrawable)obj).SupportsBrush : false);
                  break;

               case "LineColor":
                  enabled = (obj != null ? ((AnnDrawable)obj).SupportsPen : false);
                  break;

               case "Unit":
                  // Unit and Decimals are enabled whenever a control is active.
                  enabled = true;
                  break;

               case "Decimals":
                  enabled = true;
                  break;
               #endregion
               #endregion
               #endregion
            }
         }
         else
         {
            // With no control, only these two names reach enabled = true. Any other name,
            // including every checkable item, leaves both flags false, and the method returns
            // null.
            switch (name)
            {
               case "Open":
                  enabled = true;
                  break;

               case "SaveFormat":
                  enabled = true;
                  break;
               default:
                  break;
            }
         }
         // Folds the two flags into a tri-state result. null means disabled, false means enabled
         // but not checked, and true means checked. isChecked wins over enabled, so a checked item
         // comes back true even if enabled was false.
         bool? state = new bool?();
         if (enabled)
            state = new bool?(false);
         // Example: Save on a dirty image gives enabled true and isChecked false, so the result is
         // false. SizeModeFit while the viewer is in Fit mode gives true.
         if (isChecked)
            state = new bool?(true);
         return state;
      }
	  
	  	///////////////////////////Region/////////////////
	   public void Region(string mode)
      {
         // The mode names are the Region item names used in CheckEnabled without their prefix. An
         // unrecognised mode falls through the switch and changes nothing.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;

         switch (mode)
         {
            case "None":
               // None either clears an existing region or merges a visible floater into the image,
               // following the order set in CombineFloater.
               this.CombineFloater(annControl);
               break;

            case "Rectangle":
               // Setting both the mode and the shape is what lets CheckEnabled show the matching
               // Region item as checked. Selecting another shape while already in RegionCreate
               // mode changes only the type.
               annControl.Viewer.InteractiveMode = RasterViewerInteractiveMode.RegionCreate;
               annControl.Viewer.InteractiveRegionType = RasterViewerInteractiveRegionType.Rectangle;
               break;

            case "Ellipse":
               annControl.Viewer.InteractiveMode = RasterViewerInteractiveMode.RegionCreate;
               annControl.Viewer.InteractiveRegionType = RasterViewerInteractiveRegionType.Ellipse;
               break;

            case "Freehand":
               annControl.Viewer.InteractiveMode = RasterViewerInteractiveMode.RegionCreate;
               annControl.Viewer.InteractiveRegionType = RasterViewerInteractiveRegionType.Freehand;
               break;

            case "Cancel":
               // Cancel discards the floater, and any existing region on the image is left as it
               // is.
               this.CancelFloater(annControl);
               break;
         }
      }
   

   /// <summary>
   /// The parameter is always replaced by the active control. Dropping the floater discards it
   /// without merging it into the image. UpdateCommands then refreshes the enabled state of the
   /// commands.
   /// </summary>
   private void CancelFloater(UI.AnnotationsControl annControl)
      {
         annControl = this.ActiveAnnotationsControl;

         if (annControl.Viewer.FloaterImage != null)
            annControl.Viewer.FloaterImage = null;

         _mainWindow.UpdateCommands();
      }

      /// <summary>
      /// The parameter is always replaced by the active control. An existing region is cleared
      /// first; only when there is no region is a visible floater merged into the image. The merge
      /// offsets the destination and keeps its size, then drops the floater. Interactive mode is
      /// reset before the merge so that region creation stops.
      /// </summary>
      private void CombineFloater(UI.AnnotationsControl annControl)
      {
         annControl = this.ActiveAnnotationsControl;

         if (annControl.Viewer.Image.HasRegion)
            annControl.Viewer.Image.MakeRegionEmpty();
         else if (annControl.Viewer.FloaterVisible)
         {
            if (annControl.Viewer.FloaterImage != null)
            {
               annControl.Viewer.InteractiveMode = RasterViewerInteractiveMode.None;
               annControl.Viewer.CombineFloater(true, CombineFastCommandFlags.OffsetDestination | CombineFastCommandFlags.DoNotResizeDestination);
               // After the merge the floater is cleared, so ImageToRun goes back to the viewer
               // image for later commands.
               annControl.Viewer.FloaterImage = null;
            }
         }
         // This refresh runs whichever branch was taken, including when neither a region nor a
         // visible floater was present.
         _mainWindow.UpdateCommands();
      }

      /// <summary>
      /// Copies the main image's paint intensity, contrast and gamma onto a visible floater, so
      /// both are displayed with the same adjustments.
      /// </summary>
      internal void SetFloaterPaintValues()
      {
         // When there is no active control, or no floater that is both present and visible, this
         // method changes nothing.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;

         if (annControl != null)
         {
            if (annControl.Viewer.FloaterImage != null && annControl.Viewer.FloaterVisible) 
            {
                    annControl.Viewer.FloaterImage.PaintIntensity = annControl.Viewer.Image.PaintIntensity;
                    annControl.Viewer.FloaterImage.PaintContrast = annControl.Viewer.Image.PaintContrast;
                    annControl.Viewer.FloaterImage.PaintGamma = annControl.Viewer.Image.PaintGamma;
            }
         }
      }
		/////////////////////////////// End Region////////////////////////
		///////////////Start Resize//////////////////	  
	    public void Resize(string method)
      {
         // command stays null until a dialog is accepted with usable values. Only a non-null
         // command reaches RunCommand at the end.
         IRasterCommand command = null;
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         switch (method)
         {
            case "Trim":
               // The crop dialog is seeded with the current image size, and the rectangle it
               // returns is checked against the image again below.
               CropDialog dlg = new CropDialog(annControl.Viewer.Image.Width, annControl.Viewer.Image.Height, _resourceManager);
               if (dlg.ShowDialog(_mainWindow) == DialogResult.OK)
               {
                  // Example: in a 640x480 image, left 600 with width 100 ends at 700, which is
                  // past 640, so the error is shown. Left 500 with width 100 ends at 600, so it
                  // passes and a CropCommand is built.
                  RasterImage image = annControl.Viewer.Image;

                  // The crop rectangle must lie fully inside the image. Otherwise an error is
                  // shown and no command runs.
                  if (dlg.CropLeft <= image.Width && dlg.CropTop <= image.Height && dlg.CropLeft + dlg.CropWidth <= image.Width && dlg.CropTop + dlg.CropHeight <= image.Height)
                     command = new CropCommand(new System.Drawing.Rectangle(dlg.CropLeft, dlg.CropTop, dlg.CropWidth, dlg.CropHeight));
                  else
                     Messager.ShowError(_mainWindow, _resourceManager.GetString("LeadManager_ResizeTrimError"));
               }
               break;

            case "AutoTrim":
               // The auto-trim value is passed unchanged from the ValueDialog in AutoCrop mode to
               // AutoCropCommand.
               ValueDialog valueDlg = new ValueDialog(ValueDialog.TypeConstants.AutoCrop, _resourceManager);
               if (valueDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new Leadtools.ImageProcessing.Core.AutoCropCommand(valueDlg.Value);
               break;

            case "Deskew":
               // Deskew takes the fill colour for uncovered areas and the option flags straight
               // from its dialog.
               DeskewDialog deskewDlg = new DeskewDialog(_resourceManager);
               if (deskewDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new DeskewCommand(deskewDlg.FillColor, deskewDlg.Flags);
               break;

            case "FlipCustom":
               // FlipCustom passes only the dialog's Horizontal choice to FlipCommand.
               FlipDialog flipDlg = new FlipDialog(_resourceManager);
               if (flipDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new FlipCommand(flipDlg.Horizontal);
               break;

            case "RotateCustom":
               // RotateCustom passes angle, flags and fill colour from the dialog unchanged to
               // RotateCommand.
               RotateDialog rotateDlg = new RotateDialog(_resourceManager);
               if (rotateDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new RotateCommand(rotateDlg.Angle, rotateDlg.Flags, rotateDlg.FillColor);
               break;

            case "Resize":
               // The resize dialog starts from the current image size. The new width, height and
               // flags go to SizeCommand as chosen.
               ResizeDialog resizeDlg = new ResizeDialog(annControl.Viewer.Image.Width, annControl.Viewer.Image.Height, _resourceManager);
               if (resizeDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new SizeCommand(resizeDlg.ImageWidth, resizeDlg.ImageHeight, resizeDlg.Flags);
               break;

            case "Shear":
               // Shear takes angle, direction and fill colour from its dialog.
               ShearDialog shearDlg = new ShearDialog(_resourceManager);
               if (shearDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new ShearCommand(shearDlg.Angle, shearDlg.Horizontal, shearDlg.FillColor);
               break;
         }
         // command stays null when a dialog is cancelled or the method name is not recognised, so
         // nothing runs in those cases.
         if (command != null)	
            RunCommand(command);
      }
	 ////////////////End Resize////////////////
	 //////////////////////Start Effects&Dithering///////////////////////
	     public bool ShowProgressBar
      {
         // The getter returns a fixed true, so RunCommand sends commands through the progress
         // dialog branch.
         get { return true; }
          }

      /// <summary>
      /// Commands work on the floater while it exists and is visible, and on the viewer image
      /// otherwise. The setter follows the same rule and ignores null, so a failed restore never
      /// clears the viewer.
      /// </summary>
      private RasterImage ImageToRun
      {
         get
         {
            // The target is worked out again on every read. Within RunCommand, the backup, the
            // dialog and the restore therefore all reach the same image only as long as the
            // floater's presence and visibility stay unchanged between those reads.
            UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
             if (annControl.Viewer.FloaterImage != null && annControl.Viewer.FloaterVisible)
                return annControl.Viewer.FloaterImage;
             else
                return annControl.Viewer.Image;
         }
         set
         {
            if (value != null)
            {
               UI.AnnotationsControl annControl =this.ActiveAnnotationsControl;
               if (annControl.Viewer.FloaterImage != null && annControl.Viewer.FloaterVisible)
                  annControl.Viewer.FloaterImage = value;
               else
                  annControl.Viewer.Image = value;
            }
         }
      }

      /// <summary>
      /// Returns true only when a visible floater exists and the command is one of the four
      /// colour-depth commands. Every other command, and every command with no visible floater,
      /// runs on ImageToRun alone.
      /// </summary>
      private bool ShouldProcessMainImage(IRasterCommand command)
      {
         // The floater test matches the one in ImageToRun. These commands therefore reach the main
         // image only in addition to the floater, never instead of it.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
          if (annControl.Viewer.FloaterImage != null && annControl.Viewer.FloaterVisible)
         {
            if (command is GrayscaleCommand)
               return true;

            if (command is GrayScaleExtendedCommand)
               return true;

            if (command is ColorResolutionCommand)
               return true;

            if (command is HalfToneCommand)
               return true;
         }
         return false;
      }
     
      private void RunCommand(IRasterCommand command)
      {
         // The order of steps is: record the floater's centre, apply the command with a backup for
         // rollback, optionally apply it to the main image too, then move the floater back around
         // its old centre.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;

         try
         {
            // With no visible floater the offset stays (0,0). The re-centre step below is skipped
            // in that case too, so the value is not used.
            Point offset = new Point(0, 0);
            // Captures the floater's centre before the command runs, as the floater position plus
            // half the right and bottom edges of its region bounds. After the command this point
            // is used to put the resized or rotated floater back around the same centre.
            if (annControl.Viewer.FloaterVisible && annControl.Viewer.FloaterImage != null)
            {
               offset = annControl.Viewer.FloaterPosition;
               Rectangle floaterBounds = annControl.Viewer.FloaterImage.GetRegionBounds(null);
               // Example: a floater at (100,100) whose region bounds end at right 100 and bottom
               // 100 gives a centre of (150,150). That is the old centre used in the re-centre
               // example below.
               offset.Offset(floaterBounds.Right / 2, floaterBounds.Bottom / 2);
            }

            if (ShowProgressBar)
            {
               // In this branch the command is handed to the dialog together with its target image
               // and is not run here. Afterwards, dlg.Cancel decides whether the backup is
               // restored.
               CommandProgressDialog dlg = new CommandProgressDialog(_resourceManager);
               dlg.Command = command;
               dlg.Image = ImageToRun;
               // The page is recorded before cloning, so the restored copy can be set back to the
               // same page.
               int page = ImageToRun.Page;
               // Takes a full copy of every page before the dialog runs, so a cancelled command
               // can be rolled back. The page index is saved separately because the restore step
               // sets it again on the copy.
               using (RasterImage oldImage = ImageToRun.CloneAll())
               {
                  dlg.ShowDialog(_mainWindow);
                  if (dlg.Cancel)
                  {
                     // The restore clones the backup again instead of assigning oldImage itself,
                     // because oldImage is disposed when the using block ends.
                     ImageToRun = oldImage.CloneAll();
                     ImageToRun.Page = page;
                  }

                  // The dialog is hidden and disposed explicitly once its Cancel flag has been
                  // read. It is not wrapped in a using block.
                  dlg.Hide();
                  dlg.Dispose();
                  // DoEvents lets the viewer repaint after the dialog closes and before the
                  // floater is repositioned.
                  System.Windows.Forms.Application.DoEvents();
               }				
               // Added check for grayscale command use on the floater image
               if (ShouldProcessMainImage(command))
               {
                  // For the four colour-depth commands with a visible floater, the same command
                  // object is run a second time on the viewer image. This second pass has its own
                  // backup and its own cancel restore. dlg here only carries the command and image
                  // over to the new dialog dlg1.
                  dlg.Image = annControl.Viewer.Image;
                  page = annControl.Viewer.Image.Page;
                  using (RasterImage oldImage = annControl.Viewer.Image.CloneAll())
                  {
                     CommandProgressDialog dlg1 = new CommandProgressDialog(_resourceManager);
                     dlg1.Command = dlg.Command;
                     dlg1.Image = dlg.Image;
                     dlg1.ShowDialog(_mainWindow);
                     if (dlg1.Cancel)
                     {
                        // As in the first pass, the backup is cloned again because oldImage is
                        // disposed when its using block ends. The saved page is then reapplied.
                        annControl.Viewer.Image = oldImage.CloneAll();
                        annControl.Viewer.Image.Page = page;
                     }
                     dlg1.Hide();
                     dlg1.Dispose();
                     System.Windows.Forms.Application.DoEvents();
                  }
               }
            }
            else
            {
               // In this branch the command runs directly under a wait cursor, first on ImageToRun
               // and then on the viewer image for the colour-depth commands. There is no backup
               // and no cancel.
               using (new WaitCursor())
               {
                  command.Run(ImageToRun);										
                  if (ShouldProcessMainImage(command))
                     command.Run(annControl.Viewer.Image);
               }
            }

            // Center the floater image
            if (annControl.Viewer.FloaterVisible && annControl.Viewer.FloaterImage != null)
            {
               // Re-centres the floater: newOffset is the new centre from the current floater
               // width and height, and the floater moves by the difference from the old centre.
               // Example: old centre (150,150), a 100x100 floater grown to 200x200 at position
               // (100,100) has new centre (200,200), so the position moves by (-50,-50) to
               // (50,50).
               Point newOffset = annControl.Viewer.FloaterPosition;
               newOffset.Offset(annControl.Viewer.FloaterImage.Width / 2, annControl.Viewer.FloaterImage.Height / 2);
               Point moveOffset = annControl.Viewer.FloaterPosition;
               moveOffset.Offset(offset.X - newOffset.X, offset.Y - newOffset.Y);
               // The new position is the current position shifted by the gap between the old and
               // new centres, so a floater that grew or shrank stays centred where it was.
               annControl.Viewer.FloaterPosition = moveOffset;
            }
         }
         catch (System.Exception e)
         {
            // Any exception from cloning, the dialogs, running the command or repositioning is
            // shown through Messager and is not rethrown. An image already changed before the
            // failure stays as it is.
            Messager.ShowError(_mainWindow, e);
         }
      }
		//////////////////////End Effects&Dithering///////////////////////
	  	  public void Info()
      {
         // Information is shown for the viewer image itself. Unlike RunCommand, it does not go
         // through ImageToRun, so a visible floater is not what gets described.
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         ImageInformationDialog dlg = new ImageInformationDialog(_resourceManager);
         dlg.Image = annControl.Viewer.Image;
         dlg.ShowDialog(_mainWindow);
        }


        public Lead.UI.AnnotationsControl getActiveAnnotationsControl()
        {
            // This returns the same ActiveAnnotationsControl used throughout this class. It can be
            // null, which CheckEnabled handles with its else branch.
            return this.ActiveAnnotationsControl;
        }
   }
}
