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
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         bool retVal2 = false;
         bool retVal1 = false;

         // With no active annotations control, only Open and SaveFormat are enabled. Every other
         // name returns null.
         if (annControl != null)
         {
            AnnObject obj = annControl.Automation.CurrentEditObject;
            switch (name)
            {
               #region "Main Menu"
               #region "File Menu"
               case "Open":
                  retVal1 = true;
                  break;

               case "Save":
                  retVal1 = (annControl.Automation.ImageDirty || annControl.Automation.ObjectsDirty);
                  break;

               case "SaveAs":
                  retVal1 = true;
                  break;

               case "SaveFormat":
                  retVal1 = true;
                  break;

               case "Print":
                  retVal1 = (_printDocument != null);
                  break;

               case "PrintPreview":
                  retVal1 = (_printDocument != null);
                  break;

               case "Undo":
                  retVal1 = annControl.Automation.CanUndo;
                  break;

               case "Redo":
                  retVal1 = annControl.Automation.CanRedo;
                  break;

               case "Paste":
                  retVal1 = (annControl.Automation.CanPaste || annControl.Viewer.FloaterImage != null);
                  break;

               case "PasteNewImage":
                  retVal1 = (RasterClipboard.IsReady || annControl.Viewer.FloaterImage != null);
                  break;

               case "Cut":
                  retVal1 = annControl.Automation.CanCopy;
                  break;

               case "Copy":
                  retVal1 = (annControl.Automation.CanCopy || annControl.Viewer.FloaterImage != null);
                  break;

               case "Delete":
                  retVal1 = annControl.Automation.CanDelete;
                  break;

               case "SelectAll":
                  retVal1 = annControl.Automation.CanSelectAll;
                  break;

               case "SelectNone":
                  retVal1 = annControl.Automation.CanSelectNone;
                  break;
               #endregion // "File Menu"

               #region "View Menu"
               case "SizeModeFit":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Fit);
                  break;

               case "SizeModeStretch":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Stretch);
                  break;

               case "SizeModeFitAlways":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.FitAlways);
                  break;

               case "SizeModeFitWidth":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.FitWidth);
                  break;

               case "SizeModeNormal":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Normal);
                  break;

               case "Zoom":
                  // Zoom is enabled only in Normal size mode.
                  retVal1 = (annControl.Automation.Viewer.SizeMode == RasterPaintSizeMode.Normal);
                  break;

               case "InteractiveModeNone":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.None);
                  break;

               case "InteractiveModeMagnifyGlass":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.MagnifyGlass);
                  break;

               case "InteractiveModePan":
                  retVal1 = true;
                  retVal2 = (annControl.Automation.Viewer.InteractiveMode == RasterViewerInteractiveMode.Pan);
                  break;

               case "PaintProperties":
                  retVal1 = true;
                  break;

               case "UseDpi":
                  retVal1 = true;
                  retVal2 = annControl.Automation.Viewer.UseDpi;
                  break;
               #endregion // "View Menu"

               #region "Image Menu"
               case "Flip":
                  retVal1 = true;
                  break;

               case "Rotate":
                  retVal1 = true;
                  break;
               #endregion // "Image Menu"

               #region "Annotations Menu"
               case "UserModeDesign":
                  retVal1 = true;
                  retVal2 = (_automationManager.UserMode == AnnUserMode.Design);
                  break;

               case "UserModeRun":
                  retVal1 = true;
                  retVal2 = (_automationManager.UserMode == AnnUserMode.Run);
                  break;

               case "Realize":
                  retVal1 = true;
                  break;

               case "BringToFront":
                  retVal1 = annControl.Automation.CanBringToFront;
                  break;

               case "SendToBack":
                  retVal1 = annControl.Automation.CanSendToBack;
                  break;

               case "BringToFirst":
                  retVal1 = annControl.Automation.CanBringToFirst;
                  break;

               case "SendToLast":
                  retVal1 = annControl.Automation.CanSendToLast;
                  break;

               case "FlipAnn":
                  // Flipping annotations and the properties dialog are available only in Design
                  // mode, whatever the automation reports.
                  retVal1 = ((_automationManager.UserMode == AnnUserMode.Design) ? annControl.Automation.CanFlip : false);
                  break;

               case "Group":
                  retVal1 = annControl.Automation.CanGroup;
                  break;

               case "Ungroup":
                  retVal1 = annControl.Automation.CanUngroup;
                  break;

               case "Lock":
                  retVal1 = annControl.Automation.CanLock;
                  break;

               case "Unlock":
                  retVal1 = annControl.Automation.CanUnlock;
                  break;

               case "ResetRotatePoints":
                  retVal1 = annControl.Automation.CanResetRotatePoints;
                  break;

               case "RotateMode":
                  retVal1 = true;
                  retVal2 = annControl.Automation.Rotate;
                  break;

               case "AntiAlias":
                  retVal1 = true;
                  retVal2 = AntiAlias;
                  break;

               case "Properties":
                  retVal1 = ((_automationManager.UserMode == AnnUserMode.Design) ? annControl.Automation.CanShowObjectPropertiesDialog : false);
                  break;
               #endregion // "Annotations Menu"

               #region "Tools Menu"
               // Enabled when the image has a region or when a floater exists and is visible. This
               // matches the two cases that CombineFloater handles.
               case "RegionNone":
                  retVal1 = (annControl.Viewer.Image.HasRegion || (annControl.Viewer.FloaterImage != null ? annControl.Viewer.FloaterVisible : false));
                  break;

               case "RegionRectangle":
                  retVal1 = true;
                  retVal2 = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Rectangle) : false);
                  break;

               case "RegionEllipse":
                  retVal1 = true;
                  retVal2 = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Ellipse) : false);
                  break;

               case "RegionFreehand":
                  retVal1 = true;
                  retVal2 = ((annControl.Viewer.InteractiveMode == RasterViewerInteractiveMode.RegionCreate) ? (annControl.Viewer.InteractiveRegionType == RasterViewerInteractiveRegionType.Freehand) : false);
                  break;

               case "RegionCancel":
                  retVal1 = true;
                  break;

               case "Resize":
                  retVal1 = true;
                  break;
               #endregion // "Tools Menu"

               #region "PageMenu"
               case "Info":
                  retVal1 = true;
                  break;
               #endregion // "PageMenu"
               #endregion // "Main Menu"

               #region "Sidebar"
               #region "Effects"
               case "MotionBlur":
                  retVal1 = true;
                  break;

               case "AntiAliasE":
                  retVal1 = true;
                  break;

               case "Average":
                  retVal1 = true;
                  break;

               case "Sharpen":
                  retVal1 = true;
                  break;

               case "UnsharpMask":
                  retVal1 = true;
                  break;

               case "AutoBinarize":
                  retVal1 = true;
                  break;

               case "Invert":
                  retVal1 = true;
                  break;

               case "GrayScale":
                  retVal1 = true;
                  break;

               case "IntensityDetect":
                  retVal1 = true;
                  break;

               case "Solarize":
                  retVal1 = true;
                  break;

               case "Posterize":
                  retVal1 = true;
                  break;

               case "Brightness":
                  retVal1 = true;
                  break;

               case "Contrast":
                  retVal1 = true;
                  break;

               case "Hue":
                  retVal1 = true;
                  break;

               case "AddNoise":
                  retVal1 = true;
                  break;

               case "Saturation":
                  retVal1 = true;
                  break;

               case "Gamma":
                  retVal1 = true;
                  break;

               case "BalanceColors":
                  retVal1 = true;
                  break;

               case "Halftone":
                  retVal1 = true;
                  break;

               case "ColorResolution":
                  retVal1 = true;
                  break;

               case "GrayScaleFactor":
                  retVal1 = true;
                  break;

               case "Equalize":
                  retVal1 = true;
                  break;

               case "StretchIntensity":
                  retVal1 = true;
                  break;

               case "HistogramContrast":
                  retVal1 = true;
                  break;

               case "NoiseMedian":
                  retVal1 = true;
                  break;

               case "NoiseMax":
                  retVal1 = true;
                  break;

               case "NoiseMin":
                  retVal1 = true;
                  break;

               case "Fill":
                  retVal1 = true;
                  break;

               case "UniqueColors":
                  retVal1 = true;
                  break;

               case "SwapColors":
                  retVal1 = true;
                  break;

               case "Crop":
                  retVal1 = true;
                  break;

               case "RemapIntensity":
                  retVal1 = true;
                  break;

               #endregion //"Effects"

               #region "Annotation tools"
               #region "CurrentObject"
               // Each tool is enabled only in Design mode. It is checked when the automation
               // manager's current object id equals the id in that case. Ids are compared
               // directly, with negative values for built-in objects and 1000 and up for the
               // others, so each case must use a unique id.
               case "CurrentObjectSelect":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -1);
                  break;

               case "CurrentObjectPointer":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -9);
                  break;

               case "CurrentObjectLine":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -2);
                  break;

               case "CurrentObjectClosedCurve":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -8);
                  break;

               case "CurrentObjectCurve":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -7);
                  break;

               case "CurrentObjectPolyline":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -5);
                  break;

               case "CurrentObjectRectangle":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -3);
                  break;

               case "CurrentObjectTextPointer":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -14);
                  break;

               case "CurrentObjectText":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -12);
                  break;

               case "CurrentObjectEllipse":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == 1004);
                  break;

               case "CurrentObjectPolygon":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -6);
                  break;

               case "CurrentObjectFreehand":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -10);
                  break;

               case "CurrentObjectProtractor":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -24);
                  break;

               case "CurrentObjectRuler":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -22);
                  break;
               case "CurrentObjectPolyRuler":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == -23);
                  break;

               case "CurrentObjectP3Circle":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == 1000);
                  break;

               case "CurrentObjectTwoP3Circle":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == 1001);
                  break;

               case "CurrentObjectPointLine":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == 1002);
                  break;

               case "CurrentObjectTwoLine":
                  retVal1 = (_automationManager.UserMode == AnnUserMode.Design);
                  retVal2 = (_automationManager.CurrentObjectId == 1003);
                  break;
               #endregion
               #region "Font"
               case "FontFamily":
                  retVal1 = (obj != null);
                  break;

               case "FontSize":
                  retVal1 = (obj != null);
                  break;

               // Bold is enabled only when the font family has a Regular style. Italic, underline
               // and strikeout are always enabled while an object is selected. For objects without
               // font support, the name font is read inside a try block, so any failure leaves the
               // item disabled and unchecked.
               case "FontBold":
                  if (obj != null)
                  {
                     if (((AnnDrawable)obj).SupportsFont)
                     {
                        System.Drawing.FontFamily fontfamily = new System.Drawing.FontFamily(((AnnDrawable)obj).Font.FamilyName);
                        retVal1 = fontfamily.IsStyleAvailable(System.Drawing.FontStyle.Regular);
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        retVal2 = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Bold) == System.Drawing.FontStyle.Bold);
                     }
                     else
                     {
                        try
                        {
                           System.Drawing.FontFamily fontfamily = new System.Drawing.FontFamily(obj.NameFont.FamilyName);
                           retVal1 = fontfamily.IsStyleAvailable(System.Drawing.FontStyle.Regular);
                           AnnFont sfont = obj.NameFont;
                           retVal2 = ((obj.NameFont.Style & System.Drawing.FontStyle.Bold) == System.Drawing.FontStyle.Bold);
                        }
                        catch (System.Exception exp)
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
                        retVal1 = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        retVal2 = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic);
                     }
                     else
                     {
                        try
                        {
                           retVal1 = true;
                           AnnFont sfont = obj.NameFont;
                           retVal2 = ((obj.NameFont.Style & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic);
                        }
                        catch (System.Exception exp)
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
                        retVal1 = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        retVal2 = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Underline) == System.Drawing.FontStyle.Underline);
                     }
                     else
                     {
                        try
                        {
                           retVal1 = true;
                           AnnFont sfont = obj.NameFont;
                           retVal2 = ((obj.NameFont.Style & System.Drawing.FontStyle.Underline) == System.Drawing.FontStyle.Underline);
                        }
                        catch (System.Exception exp)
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
                        retVal1 = true;
                        AnnFont sfont = ((AnnDrawable)obj).Font;
                        retVal2 = ((((AnnDrawable)obj).Font.Style & System.Drawing.FontStyle.Strikeout) == System.Drawing.FontStyle.Strikeout);
                     }
                     else
                     {
                        try
                        {
                           retVal1 = true;
                           AnnFont sfont = obj.NameFont;
                           retVal2 = ((obj.NameFont.Style & System.Drawing.FontStyle.Strikeout) == System.Drawing.FontStyle.Strikeout);
                        }
                        catch (System.Exception exp)
                        {
                           //Don't tell me about it
                        }
                     }
                  }
                  break;
               #endregion
               #region "Misc more"
               case "Send":
                  retVal1 = true;
                  break;

               case "TextColor":
                  retVal1 = (obj != null ? ((AnnDrawable)obj).SupportsFont : false);
                  break;

               case "FillColor":
                  retVal1 = (obj != null ? ((AnnDrawable)obj).SupportsBrush : false);
                  break;

               case "LineColor":
                  retVal1 = (obj != null ? ((AnnDrawable)obj).SupportsPen : false);
                  break;

               case "Unit":
                  retVal1 = true;
                  break;

               case "Decimals":
                  retVal1 = true;
                  break;
               #endregion
               #endregion
               #endregion
            }
         }
         else
         {
            switch (name)
            {
               case "Open":
                  retVal1 = true;
                  break;

               case "SaveFormat":
                  retVal1 = true;
                  break;
               default:
                  break;
            }
         }
         // Folds the two flags into a tri-state result. null means disabled, false means enabled
         // but not checked, and true means checked. retVal2 wins over retVal1, so a checked item
         // comes back true even if retVal1 was false.
         bool? retVal3 = new bool?();
         if (retVal1)
            retVal3 = new bool?(false);
         if (retVal2)
            retVal3 = new bool?(true);
         return retVal3;
      }
	  
	  	///////////////////////////Region/////////////////
	   public void Region(string mode)
      {
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;

         switch (mode)
         {
            case "None":
               this.CombineFloater(annControl);
               break;

            case "Rectangle":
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
               annControl.Viewer.FloaterImage = null;
            }
         }
         _mainWindow.UpdateCommands();
      }

      /// <summary>
      /// Copies the main image's paint intensity, contrast and gamma onto a visible floater, so
      /// both are displayed with the same adjustments.
      /// </summary>
      internal void SetFloaterPaintValues()
      {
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
         IRasterCommand command = null;
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         switch (method)
         {
            case "Trim":
               CropDialog dlg = new CropDialog(annControl.Viewer.Image.Width, annControl.Viewer.Image.Height, _resourceManager);
               if (dlg.ShowDialog(_mainWindow) == DialogResult.OK)
               {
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
               ValueDialog valueDlg = new ValueDialog(ValueDialog.TypeConstants.AutoCrop, _resourceManager);
               if (valueDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new Leadtools.ImageProcessing.Core.AutoCropCommand(valueDlg.Value);
               break;

            case "Deskew":
               DeskewDialog deskewDlg = new DeskewDialog(_resourceManager);
               if (deskewDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new DeskewCommand(deskewDlg.FillColor, deskewDlg.Flags);
               break;

            case "FlipCustom":
               FlipDialog flipDlg = new FlipDialog(_resourceManager);
               if (flipDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new FlipCommand(flipDlg.Horizontal);
               break;

            case "RotateCustom":
               RotateDialog rotateDlg = new RotateDialog(_resourceManager);
               if (rotateDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new RotateCommand(rotateDlg.Angle, rotateDlg.Flags, rotateDlg.FillColor);
               break;

            case "Resize":
               ResizeDialog resizeDlg = new ResizeDialog(annControl.Viewer.Image.Width, annControl.Viewer.Image.Height, _resourceManager);
               if (resizeDlg.ShowDialog(_mainWindow) == DialogResult.OK)
                  command = new SizeCommand(resizeDlg.ImageWidth, resizeDlg.ImageHeight, resizeDlg.Flags);
               break;

            case "Shear":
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
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;

         try
         {
            Point offset = new Point(0, 0);
            // Captures the floater's centre before the command runs, as the floater position plus
            // half the right and bottom edges of its region bounds. After the command this point
            // is used to put the resized or rotated floater back around the same centre.
            if (annControl.Viewer.FloaterVisible && annControl.Viewer.FloaterImage != null)
            {
               offset = annControl.Viewer.FloaterPosition;
               Rectangle floaterBounds = annControl.Viewer.FloaterImage.GetRegionBounds(null);
               offset.Offset(floaterBounds.Right / 2, floaterBounds.Bottom / 2);
            }

            if (ShowProgressBar)
            {
               CommandProgressDialog dlg = new CommandProgressDialog(_resourceManager);
               dlg.Command = command;
               dlg.Image = ImageToRun;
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

                  dlg.Hide();
                  dlg.Dispose();
                  // DoEvents lets the viewer repaint after the dialog closes and before the
                  // floater is repositioned.
                  System.Windows.Forms.Application.DoEvents();
               }				
               // Added check for grayscale command use on the floater image
               if (ShouldProcessMainImage(command))
               {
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
               annControl.Viewer.FloaterPosition = moveOffset;
            }
         }
         catch (System.Exception e)
         {
            Messager.ShowError(_mainWindow, e);
         }
      }
		//////////////////////End Effects&Dithering///////////////////////
	  	  public void Info()
      {
         UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
         ImageInformationDialog dlg = new ImageInformationDialog(_resourceManager);
         dlg.Image = annControl.Viewer.Image;
         dlg.ShowDialog(_mainWindow);
        }


        public Lead.UI.AnnotationsControl getActiveAnnotationsControl()
        {
            UI.AnnotationsControl annControl = this.ActiveAnnotationsControl;
            return annControl;
        }
   }
}
