/*
 * Runs image effects, mails images and edits annotation fonts, always for whichever annotations
 * control is active. Effect maps a menu name to a dialog, builds the matching raster command from
 * the dialog's values and hands it to RunCommand, then reports a color count if that command was
 * the one chosen. SendImage saves a temporary JPEG copy when the image has no file on disk or has
 * unsaved changes, restores the control's path and dirty flags, and passes the file to
 * SendMultipleImages, which attaches it through MAPI. The font properties read from or write to
 * the current edit object's Font when it supports fonts, otherwise its NameFont. When nothing is
 * selected they fall back to the shared _defaultFont, which the setters update before calling
 * UpdateAllObjects and repainting the viewer.
 */
using Insight;
using Insight.Utilities;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.Codecs;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing.Core;
using Leadtools.ImageProcessing.Effects;
using Leadtools.WinForms;
using Lead.UI;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using MainDemo;

namespace Lead
{
    /// <summary>
    /// This class manages the image process functions from Lead.
    /// </summary>
    public partial class LeadManager
    {
        #region Effects

        /// <summary>
        /// Chooses one command from effectName and runs it only when it is not null, so a cancelled
        /// dialog, the "Count" case or any unknown name ends with no change to the image. Names are
        /// matched exactly and case-sensitively by the switch.
        /// </summary>
        public void Effect(string effectName)
        {
            // Stays null unless a case builds a command; null is the signal that nothing should
            // run.
            IRasterCommand        command = null;
            // Read once up front; the cases that pass annotationsControl.Viewer.Image to a dialog
            // need an active control with a loaded image, since nothing here checks it for null.
            AnnotationsControl    annotationsControl = ActiveAnnotationsControl;

            // Get which command we want to run
            switch (effectName)
            {
                
                case "MotionBlur" :
                    // Most dialog cases share one shape: build the dialog with the resource
                    // manager for its strings, show it modally, and build the command from its
                    // properties only on DialogResult.OK.
                    MotionBlurDialog motionBlurDialog = new MotionBlurDialog(this._resourceManager);

                    // Any result other than OK, such as Cancel or closing the window, leaves
                    // command null.
                    if (motionBlurDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new MotionBlurCommand(motionBlurDialog.Dimension, motionBlurDialog.Angle, motionBlurDialog.UniDirectional);
                    break;

                case "AntiAlias" :
                    // The dialog receives the current image's bits per pixel before it is shown,
                    // so this case needs a loaded image.
                    AntiAliasDialog antiAliasDialog = new AntiAliasDialog(annotationsControl.Viewer.Image.BitsPerPixel, _resourceManager);

                    if (antiAliasDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new AntiAliasingCommand(antiAliasDialog.Threshold, antiAliasDialog.Dimension, antiAliasDialog.Filter);
                    break;

                case "Average" :
                    // ValueDialog serves several single-value effects; the TypeConstants member
                    // picks which effect it is set up for, and its Value goes straight into the
                    // command.
                    ValueDialog averageDialog = new ValueDialog(ValueDialog.TypeConstants.Average, this._resourceManager);

                    if (averageDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new AverageCommand(averageDialog.Value);
                    break;

                case "UnsharpMask":
                    UnsharpMaskDialog unsharpMaskDialog = new UnsharpMaskDialog(this._resourceManager);

                    if (unsharpMaskDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new UnsharpMaskCommand(unsharpMaskDialog.Amount, unsharpMaskDialog.Radius, unsharpMaskDialog.Threshold, unsharpMaskDialog.ColorSpace);
                    break;

                case "Sharpen" :
                    ValueDialog sharpenDialog = new ValueDialog(ValueDialog.TypeConstants.Sharpen, this._resourceManager);

                    if (sharpenDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new SharpenCommand(sharpenDialog.Value);
                    break;

                case "Invert":
                    // Invert needs no settings, so the command is built without showing a dialog.
                    command = new InvertCommand();
                    break;

                case "GrayScale":
                    GrayScaleDialog grayScaleDialog = new GrayScaleDialog(this._resourceManager);

                    if (grayScaleDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new GrayscaleCommand(grayScaleDialog.BitsPerPixel);
                    break;

                case "IntensityDetect" :
                    IntensityDetectDialog intensityDetectDialog = new IntensityDetectDialog(this._resourceManager);

                    if (intensityDetectDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new IntensityDetectCommand(intensityDetectDialog.Low, intensityDetectDialog.High, intensityDetectDialog.InColor, intensityDetectDialog.OutColor, intensityDetectDialog.Channel);
                    break;

                case "Solarize" :
                    ValueDialog solarizeDialog = new ValueDialog(ValueDialog.TypeConstants.Solarize, this._resourceManager);

                    if (solarizeDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new SolarizeCommand(solarizeDialog.Value);
                    break;
                
                case "Posterize" :
                    ValueDialog posterizeDialog = new ValueDialog(ValueDialog.TypeConstants.Posterize, this._resourceManager);

                    if (posterizeDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new PosterizeCommand(posterizeDialog.Value);
                    break;

                case "Brightness" :
                    // The Brightness, Contrast, Saturation, Gamma and BalanceColors dialogs get
                    // the image itself and are shown with no owner argument, unlike the dialogs
                    // here that pass _mainWindow.
                    BrightnessDialog brightnessDialog = new BrightnessDialog(annotationsControl.Viewer.Image, this._resourceManager);

                    if (brightnessDialog.ShowDialog() == DialogResult.OK)
                        command = new ChangeIntensityCommand(brightnessDialog.Brightness);
                    break;

                case "Contrast" :
                    ContrastDialog contrastDialog = new ContrastDialog(annotationsControl.Viewer.Image, this._resourceManager);

                    if (contrastDialog.ShowDialog() == DialogResult.OK)
                        command = new ChangeContrastCommand(contrastDialog.Contrast);
                    break;

                case "Hue" :
                    ValueDialog hueDialog = new ValueDialog(ValueDialog.TypeConstants.Hue, this._resourceManager);

                    if (hueDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new ChangeHueCommand(hueDialog.Value);
                    break;

                case "Saturation" :
                    SaturationDialog saturationDialog = new SaturationDialog(annotationsControl.Viewer.Image, this._resourceManager);

                    if (saturationDialog.ShowDialog() == DialogResult.OK)
                        command = new ChangeSaturationCommand(saturationDialog.Saturation);
                    break;

                case "Gamma" :
                    GammaAdjustmentDialog gammaAdjustmentDialog = new GammaAdjustmentDialog(annotationsControl.Viewer.Image, this._resourceManager);

                    if (gammaAdjustmentDialog.ShowDialog() == DialogResult.OK)
                        command = new GammaCorrectCommand(gammaAdjustmentDialog.Gamma);
                    break;

                case "BalanceColors" :
                    BalanceColorsDialog balanceColorsDialog = new BalanceColorsDialog(annotationsControl.Viewer.Image, this._resourceManager);
                    // Seeds the weights so red maps to red, green to green and blue to blue at 1
                    // before the user edits them; the three weight objects then go to the command
                    // as the user left them.
                    balanceColorsDialog.RedWeights.ToRed = 1;
                    balanceColorsDialog.GreenWeights.ToGreen = 1;
                    balanceColorsDialog.BlueWeights.ToBlue = 1;

                    if (balanceColorsDialog.ShowDialog() == DialogResult.OK)
                        command = new BalanceColorsCommand(balanceColorsDialog.RedWeights, balanceColorsDialog.GreenWeights, balanceColorsDialog.BlueWeights);
                    break;

                case "Halftone" :
                    HalftoneDialog halftoneDialog = new HalftoneDialog(this._resourceManager);

                    if (halftoneDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new HalfToneCommand(halftoneDialog.Type, halftoneDialog.Angle, halftoneDialog.Dimension, null);
                    break;

                case "ColorResolution" :
                    ColorResolutionDialog colorResolutionDialog = new ColorResolutionDialog(annotationsControl.Viewer.Image, this._resourceManager);
                    // Starts the dialog at the image's current depth, so OK without changes asks
                    // for the same bits per pixel, e.g. a 24-bit image opens at 24; the command is
                    // built with mode None and a null last argument.
                    colorResolutionDialog.BitsPerPixel = annotationsControl.Viewer.Image.BitsPerPixel;

                    if (colorResolutionDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new ColorResolutionCommand(ColorResolutionCommandMode.None, colorResolutionDialog.BitsPerPixel, colorResolutionDialog.Order,
                                                             colorResolutionDialog.DitheringMethod, colorResolutionDialog.PaletteFlags, null);
                    break;

                case "GrayScaleFactor" :
                    GrayScaleFactorDialog grayScaleFactorDialog = new GrayScaleFactorDialog(_resourceManager);

                    if (grayScaleFactorDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new GrayScaleExtendedCommand(grayScaleFactorDialog.RedFactor, grayScaleFactorDialog.GreenFactor, grayScaleFactorDialog.BlueFactor);
                    break;

                case "Count" :
                    // Matches the name but builds no command, so it does nothing; color counting
                    // is done by the "UniqueColors" case.
                    break;

                case "Equalize" :
                    HistogramEqualizeDialog histogramEqualizeDialog = new HistogramEqualizeDialog(this._resourceManager);

                    if (histogramEqualizeDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new HistogramEqualizeCommand(histogramEqualizeDialog.ColorSpace);
                    break;

                case "StretchIntensity" :
                    // Runs with no settings and no dialog.
                    command = new StretchIntensityCommand();
                    break;

                case "HistogramContrast" :
                    ValueDialog histogramContrastDialog = new ValueDialog(ValueDialog.TypeConstants.HistoContrast, this._resourceManager);

                    if (histogramContrastDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new HistogramContrastCommand(histogramContrastDialog.Value);
                    break;

                case "Fill" :
                    // _fillColor is passed by reference, so the picker can change it and the
                    // chosen color carries over to later fills; a false return leaves command
                    // null.
                    if (Tools.ShowColorDialog(_mainWindow, ref _fillColor))
                        command = new FillCommand(_fillColor);
                    break;

                case "UniqueColors" :
                    // Built with no dialog; its ColorCount is read after the run, below.
                    command = new ColorCountCommand();
                    break;

                case "SwapColors" :
                    SwapColorsDialog swapColorsDialog = new SwapColorsDialog(this._resourceManager);

                    if (swapColorsDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new SwapColorsCommand(swapColorsDialog.Type);
                    break;

                case "NoiseMedian" :
                    ValueDialog medianDialog = new ValueDialog(ValueDialog.TypeConstants.Median, this._resourceManager);

                    if (medianDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new MedianCommand(medianDialog.Value);
                    break;

                case "AddNoise" :
                    AddNoiseDialog addNoiseDialog = new AddNoiseDialog(this._resourceManager);

                    if (addNoiseDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new AddNoiseCommand(addNoiseDialog.Range, addNoiseDialog.Channel);
                    break;

                case "NoiseMax" :
                    ValueDialog maximumDialog = new ValueDialog(ValueDialog.TypeConstants.Max, this._resourceManager);

                    if (maximumDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new MaximumCommand(maximumDialog.Value);
                    break;

                case "NoiseMin" :
                    ValueDialog minimumDialog = new ValueDialog(ValueDialog.TypeConstants.Min, this._resourceManager);

                    if (minimumDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                        command = new MinimumCommand(minimumDialog.Value);
                    break;

                case "RemapIntensity" :
                    // The dialog supplies both the flags and the lookup table the command remaps
                    // intensities through.
                    RemapIntensityDialog remapIntensityDialog = new RemapIntensityDialog(this._resourceManager);

                    //Run
                    if (remapIntensityDialog.ShowDialog(_mainWindow) == DialogResult.OK)
                    {
                        command = new RemapIntensityCommand(remapIntensityDialog.Flags, remapIntensityDialog.LookupTable);
                    }
                    break;
                
                // Unknown names end here with command still null.
                default :
                    break;
            }

            // RunCommand is reached only with a command built above.
            if (command != null)
                RunCommand(command);

            // A null command fails this type test, so the message shows only after a UniqueColors
            // run; the count is read from the same command object RunCommand was given.
            if (command is ColorCountCommand)
            {
                int colorCount = 0;

                //Get command outputs.
                colorCount = (command as ColorCountCommand).ColorCount;

                // The resource string is a format pattern whose first placeholder gets the count,
                // e.g. 1520 becomes "1520"; the caption is empty.
                MessageBox.Show(String.Format(this._resourceManager.GetString("LeadManager_EffectColorCountMessage"), colorCount.ToString()), @"", MessageBoxButtons.OK);
            }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Shutdown the codec
        /// </summary>
        public void ShutDown()
        {
            // RasterCodecs.Shutdown is a static call, so it affects codec use across the process
            // rather than one instance; call it only when no more loading or saving will happen.
            RasterCodecs.Shutdown();
        }

        /// <summary>
        /// Exposes the pan viewer field; its inner PanViewer member is the control that SetActive
        /// binds to a viewer.
        /// </summary>
        public AnnPanViewer             PanViewer           { get { return _panViewer; } }

        /// <summary>
        /// Marks the given control active and binds the pan window to its viewer; passing null
        /// unbinds the pan window so it shows no viewer. It does not clear IsActive on a control
        /// that was active before.
        /// </summary>
        public void SetActive(AnnotationsControl annotationsControl)
        {
            if (annotationsControl != null)
            {
                annotationsControl.IsActive = true;
                // Docking both the inner control and the wrapper to Fill makes the pan view take
                // its host's full area.
                PanViewer.PanViewer.Dock = DockStyle.Fill;
                PanViewer.PanViewer.Viewer = annotationsControl.Viewer;
                PanViewer.Dock = DockStyle.Fill;
            }
            else
                PanViewer.PanViewer.Viewer = null;
        }


        /// <summary>
        /// Mails the active control's image: if its file is on disk and there are no unsaved image
        /// or annotation changes, that file is attached as it is; otherwise a JPEG copy is written
        /// under the application data Mail folder and attached instead.
        /// </summary>
        public void SendImage()
        {
            AnnotationsControl annotationsControl = ActiveAnnotationsControl;
            // Requires both an active control and its automation; otherwise nothing is mailed.
            if ((annotationsControl != null) && (annotationsControl.Automation != null))
            {
                // Set true only when File.Exists confirms the image file; any exception during the
                // check leaves it false.
                bool fileExists = false;
                // Starts as the image file's path and is replaced by the mail copy's path only if
                // a copy is saved.
                string fileName = annotationsControl.ImageFileName;
                try
                {
                    if (File.Exists(fileName))
                    {
                        fileExists = true;
                    }
                }
                catch (Exception)
                {
                    fileExists = false;
                }

                // Kept so FilePath can be put back after a temporary copy is deleted.
                string oldFilename = annotationsControl.FilePath;
                string fullFileName;
                // Any of the three conditions forces a fresh copy, since the file on disk either
                // does not exist or would lack the current pixels or annotations.
                if (!fileExists || annotationsControl.Automation.ImageDirty || annotationsControl.Automation.ObjectsDirty)
                {
                    // From here fileName is rebuilt from FilePath rather than ImageFileName;
                    // fullFileName keeps the unmodified FilePath for the restore below.
                    fileName = annotationsControl.FilePath;
                    fullFileName = fileName;
                    // Example: FilePath C:\docs\scan.tif becomes scan.email.jpg, because
                    // ChangeExtension replaces .tif with .email.jpg and GetFileName drops the
                    // folder.
                    fileName = Path.GetFileName(Path.ChangeExtension(fileName, "email.jpg"));
                    // The folder path and the bare name are joined by plain concatenation, with no
                    // separator added here.
                    fileName = Insight.ApplicationEnvironment.PathApplicationData("Mail", true) + fileName;
                    // The mail copy is JPEG with 4:2:2 chroma subsampling at quality 90, whatever
                    // the source format was.
                    RasterImageFormat saveFormat = RasterImageFormat.Jpeg422;
                    int quality = 90;
                    // Snapshot of the dirty flags, image file name and original format; the lines
                    // after saveThere write each of them back.
                    bool objectsDirty = annotationsControl.Automation.ObjectsDirty, imageDirty = annotationsControl.Automation.ImageDirty;
                    string imageFileName = annotationsControl.ImageFileName;
                    RasterImageFormat imageFormat = annotationsControl.Viewer.Image.OriginalFormat;
                    // Writes the current document to fileName in the format and quality above; the
                    // two false arguments are passed as they stand.
                    _mainWindow.saveThere(fileName, saveFormat, quality, false, false);
                    // The control's FilePath, its file and format and its unsaved changes are
                    // restored after saving, so the temporary mail copy does not become the
                    // document's path or save.
                    annotationsControl.FilePath = fullFileName;
                    annotationsControl.ImageFileName = imageFileName;
                    annotationsControl.Viewer.Image.OriginalFormat = imageFormat;
                    annotationsControl.Automation.ObjectsDirty = objectsDirty;
                    annotationsControl.Automation.ImageDirty = imageDirty;
                }

                // SendMultipleImages takes a list, so the single name is wrapped; fileName is
                // either the original file or the mail copy at this point.
                List<string> fileNames = new List<string>();
                fileNames.Add(fileName);

                SendMultipleImages(fileNames);

                // Only when the original file was missing is the mail copy deleted and FilePath
                // reset to oldFilename; when the original existed but had unsaved changes, the
                // copy stays in the Mail folder.
                if (!fileExists)
                {
                    try
                    {
                        // If the delete throws, the next line is skipped too, so FilePath is not
                        // reset; the exception is ignored.
                        File.Delete(fileName);
                        annotationsControl.FilePath = oldFilename;
                    }
                    catch (Exception)
                    {
                        // ignored
                    }
                }
            }
        }


        //
        // Sends multiple image attachments to MAPI
        //
        internal void SendMultipleImages(List<string> fileNames)
        {
            // Attaches every file in list order and builds a comma-separated list of their bare
            // names for the subject, e.g. C:\a\x.jpg and C:\b\y.png give "x.jpg, y.png". An empty
            // list gives no attachments and a subject of the resource text plus a trailing space.
            MAPI myMapi = new MAPI(this._resourceManager);

            string fileNamesHumanReadable = "";
            for (int a = 0; a < fileNames.Count; a++)
            {
                myMapi.AddAttachment(fileNames[a]);
                fileNamesHumanReadable += Path.GetFileName(fileNames[a]);
                // The separator goes after every name except the last.
                if (a<fileNames.Count-1)
                {
                    fileNamesHumanReadable += ", ";
                }
            }

            // The subject is the resource text, a space and the name list; the body is passed
            // empty.
            myMapi.SendMailPopup(this._resourceManager.GetString("LeadManager_SendMailSubject")+" "+fileNamesHumanReadable, "");
        }


        //
        // Sends a file as an attachment to MAPI
        //
        public void SendFile(string fileName)
        {
            // Unlike SendMultipleImages, a missing file is skipped without error, yet its name
            // still goes into the subject, so the popup can open with no attachment.
            MAPI myMapi = new MAPI(this._resourceManager);

            // Send document
            if (File.Exists(fileName))
                myMapi.AddAttachment(fileName);

            myMapi.SendMailPopup(this._resourceManager.GetString("LeadManager_SendMailSubject") + " " + Path.GetFileName(fileName), "");
        }

        #region Font


        //
        // Sets or gets FontFamily
        public string FontFamily
        {
            // Starts from the default family and replaces it with the current edit object's
            // family; with no active control, no edit object or a NameFont read that throws, the
            // default is returned.
            get
            {
                string currentFont = _defaultFont.FamilyName;

                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    // Unlike SendImage, Automation is not checked for null here, so the font
                    // properties expect an active control to have one.
                    AnnAutomation automation = annotationsControl.Automation;
                    // A null edit object means nothing is selected and the default family stands.
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            currentFont = font.FamilyName;
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If this read throws, currentFont keeps the default family.
                                AnnFont font = automationObject.NameFont;
                                currentFont = font.FamilyName;
                            }
                            catch(Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                    }
                }

                return currentFont;
            }

            set
            {
                // Changes the family only on the current edit object, keeping its style where the
                // new family supports it; with nothing selected the assignment is dropped and
                // _defaultFont stays as it was.
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            // The object's current style, e.g. Bold|Italic, is tested against the
                            // new family as one combination.
                            FontStyle style = font.Style;
                            // new FontFamily throws ArgumentException for a family name not
                            // installed on the system; in this branch there is no try, so the
                            // exception reaches the caller.
                            FontFamily fontFamily = new FontFamily(value);
                            // When the combined style is unavailable, Italic is tried, then Bold,
                            // and Bold wins if both exist. Example: Bold|Italic on a family with
                            // Regular and Bold only gives Bold; with Regular and Italic only gives
                            // Italic; if neither is available the old style is kept.
                            if (!fontFamily.IsStyleAvailable(style))
                            {
                                if (fontFamily.IsStyleAvailable(FontStyle.Italic))
                                {
                                    font.Style = FontStyle.Italic;
                                }
                                if (fontFamily.IsStyleAvailable(FontStyle.Bold))
                                {
                                    font.Style = FontStyle.Bold;
                                }
                            }
                            // Stores fontFamily.Name, the name GDI+ resolved, rather than the raw
                            // value string.
                            font.FamilyName = fontFamily.Name;
                            // Once the object holds the changed font, that same font becomes the
                            // default the getters return when nothing is selected.
                            automationObject.Font = font;

                            // Set the default
                            _defaultFont = font;

                            // Update the queued objects
                            UpdateAllObjects();
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;
                                FontStyle style = font.Style;
                                // Here an unknown family name throws inside the try, so the catch
                                // ends the change silently, just as for a missing name tag.
                                FontFamily fontFamily = new FontFamily(value);
                                if (!fontFamily.IsStyleAvailable(style))
                                {
                                    if (fontFamily.IsStyleAvailable(FontStyle.Italic))
                                    {
                                        font.Style = FontStyle.Italic;
                                    }
                                    if (fontFamily.IsStyleAvailable(FontStyle.Bold))
                                    {
                                        font.Style = FontStyle.Bold;
                                    }
                                }
                                // Same family, style fallback and default update as the text
                                // branch, applied to the name tag font.
                                font.FamilyName = fontFamily.Name;
                                automationObject.NameFont = font;

                                // Set the default
                                _defaultFont = font;

                                // Update the queued objects
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                        // Runs after either branch so the viewer repaints, including when the
                        // name-tag branch caught an exception and changed nothing.
                        annotationsControl.Viewer.Invalidate();
                    }
                }
            }
        }


        //
        // Sets or gets FontSize
        public string FontSize
        {
            get
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                // The default size is read first and is replaced only by a size read successfully
                // from the current edit object.
                float currentFontSize = _defaultFont.Size.Value;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            currentFontSize = font.Size.Value;
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If this read throws, currentFontSize keeps the default size.
                                AnnFont font = automationObject.NameFont;
                                currentFontSize = font.Size.Value;
                            }
                            catch(Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                    }
                }

                // float.ToString uses the current culture, e.g. 12.5 becomes "12.5" or "12,5"
                // depending on the decimal separator; float.Parse in the setter reads the same
                // culture, so the text round-trips.
                return currentFontSize.ToString();
            }

            set
            {
                // Only the current edit object's size changes; with nothing selected the value is
                // dropped and the default size stays.
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            AnnLength size = font.Size;
                            // float.Parse throws FormatException for text such as "abc"; in this
                            // branch that reaches the caller before any font is changed.
                            size.Value = float.Parse(value);
                            // Only the length's Value is replaced; the existing length is reused,
                            // so any other setting it carries stays as it was, and it is written
                            // back through the font to the object.
                            font.Size = size;
                            automationObject.Font = font;

                            // Set the default
                            _defaultFont = font;

                            // Update the queued objects
                            UpdateAllObjects();
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;
                                AnnLength size = font.Size;
                                // Here a parse failure is caught by the catch below, so bad text
                                // leaves the name tag size unchanged and raises no error.
                                size.Value = float.Parse(value);
                                font.Size = size;
                                automationObject.NameFont = font;

                                // Set the default
                                _defaultFont = font;

                                // Update the queued objects
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                        // Repaints after either branch, also when the name-tag branch changed
                        // nothing.
                        annotationsControl.Viewer.Invalidate();
                    }
                }
            }
        }


        //
        // Sets or gets FontBold
        public bool FontBold
        {
            // Reports whether the Bold bit is set on the edit object's text font or name tag font;
            // a name tag read that throws falls through to the default's Bold bit, as does having
            // no selection.
            get
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            // Masking keeps only the Bold bit, e.g. Bold|Italic masked with Bold
                            // equals Bold, so the result is true.
                            return ((font.Style & FontStyle.Bold) == FontStyle.Bold);
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;
                                return ((font.Style & FontStyle.Bold) == FontStyle.Bold);
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                    }
                }

                // Nothing selected, return default
                return ((_defaultFont.Style & FontStyle.Bold) == FontStyle.Bold);
            }

            // The assigned value is not read: every set flips the Bold bit of the edit object's
            // font, so callers use it as a toggle, and assigning true to bold text turns bold off.
            set
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;

                            // If the font family does not support regular, do not allow the toggle
                            FontFamily fontFamily = new FontFamily(font.FamilyName);
                            // Returns early, skipping UpdateCommands and Invalidate, when the
                            // family has no regular style.
                            if (!fontFamily.IsStyleAvailable(FontStyle.Regular))
                                return;

                            // Toggle the bold
                            if ((font.Style & FontStyle.Bold) == FontStyle.Bold)
                                font.Style = font.Style & ~(font.Style & FontStyle.Bold);
                            else
                                font.Style = font.Style | FontStyle.Bold;

                            // Example of the flip above: Bold|Underline clears to Underline, and
                            // Italic gains Bold to become Bold|Italic. Only the resulting style,
                            // read back from the object, is then copied into _defaultFont; its
                            // family and size stay as they were.
                            automationObject.Font = font;

                            // Set the default
                            _defaultFont.Style = automationObject.Font.Style;

                            // Update the queued objects
                            UpdateAllObjects();
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;

                                // If the font family does not support regular, do not allow the toggle
                                FontFamily fontFamily = new FontFamily(font.FamilyName);
                                // A return inside the try still leaves the whole setter, so
                                // UpdateCommands and Invalidate are skipped here too.
                                if (!fontFamily.IsStyleAvailable(FontStyle.Regular))
                                    return;

                                // Toggle the bold
                                if ((font.Style & FontStyle.Bold) == FontStyle.Bold)
                                    font.Style = font.Style & ~(font.Style & FontStyle.Bold);
                                else
                                    font.Style = font.Style | FontStyle.Bold;

                                automationObject.NameFont = font;

                                // Set the default
                                _defaultFont.Style = automationObject.NameFont.Style;

                                // Update the queued objects
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }

                        // Runs after either branch, also when the name-tag branch caught an
                        // exception and changed nothing.
                        _mainWindow.UpdateCommands();

                        annotationsControl.Viewer.Invalidate();
                    }
                }
            }
        }


        //
        // Sets or gets FontItalic
        public bool FontItalic
        {
            // Same lookup and fallback as FontBold, testing the Italic bit instead.
            get
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            return ((font.Style & FontStyle.Italic) == FontStyle.Italic);
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                AnnFont font = automationObject.NameFont;
                                return ((font.Style & FontStyle.Italic) == FontStyle.Italic);
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                    }
                }

                // Nothing selected, return default
                return ((_defaultFont.Style & FontStyle.Italic) == FontStyle.Italic);
            }

            // Also a toggle that ignores the assigned value; unlike FontBold, neither branch
            // checks for a regular style, so the flip is attempted for any family.
            set
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;

                            // Toggle the italic
                            if ((font.Style & FontStyle.Italic) == FontStyle.Italic)
                                font.Style = font.Style & ~(font.Style & FontStyle.Italic);
                            else
                                font.Style = font.Style | FontStyle.Italic;

                            // Example of the flip above: Italic|Underline becomes Underline, and
                            // Regular, which is zero, becomes Italic.
                            automationObject.Font = font;

                            // Set the default
                            _defaultFont.Style = automationObject.Font.Style;

                            // Update the queued objects
                            UpdateAllObjects();
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;

                                // Toggle the italic
                                if ((font.Style & FontStyle.Italic) == FontStyle.Italic)
                                    font.Style = font.Style & ~(font.Style & FontStyle.Italic);
                                else
                                    font.Style = font.Style | FontStyle.Italic;

                                automationObject.NameFont = font;

                                // Set the default
                                _defaultFont.Style = automationObject.NameFont.Style;

                                // Update the queued objects
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }

                        }

                        // Runs for both branches before the repaint, including after a caught name
                        // tag exception.
                        _mainWindow.UpdateCommands();

                        annotationsControl.Viewer.Invalidate();
                    }
                }
            }
        }


        //
        // Sets or gets FontUnderline
        public bool FontUnderline
        {
            // Same lookup and fallback as FontBold, testing the Underline bit instead.
            get
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;
                            return ((font.Style & FontStyle.Underline) == FontStyle.Underline);
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                AnnFont font = automationObject.NameFont;
                                return ((font.Style & FontStyle.Underline) == FontStyle.Underline);
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }
                    }
                }

                // Nothing selected, return default
                return ((_defaultFont.Style & FontStyle.Underline) == FontStyle.Underline);
            }

            // A toggle like the others that ignores the assigned value; here only the name-tag
            // branch returns early for a family without a regular style, while the text branch
            // flips underline without that check.
            set
            {
                AnnotationsControl annotationsControl = ActiveAnnotationsControl;
                if (annotationsControl != null)
                {
                    AnnAutomation automation = annotationsControl.Automation;
                    AnnObject automationObject = automation.CurrentEditObject;
                    if (automationObject != null)
                    {
                        // Text
                        if (automationObject.SupportsFont)
                        {
                            AnnFont font = automationObject.Font;

                            // Toggle the underline
                            if ((font.Style & FontStyle.Underline) == FontStyle.Underline)
                                font.Style = font.Style & ~(font.Style & FontStyle.Underline);
                            else
                                font.Style = font.Style | FontStyle.Underline;

                            automationObject.Font = font;

                            // Set the default
                            _defaultFont.Style = automationObject.Font.Style;

                            // Update the queued objects
                            UpdateAllObjects();
                        }
                        // Name tag
                        else
                        {
                            try
                            {
                                // If Name tag can be read, then it
                                // must support fonts
                                AnnFont font = automationObject.NameFont;

                                // If the font family does not support regular, do not allow the toggle
                                FontFamily fontFamily = new FontFamily(font.FamilyName);
                                // This early return skips UpdateCommands and Invalidate, as in
                                // FontBold.
                                if (!fontFamily.IsStyleAvailable(FontStyle.Regular))
                                    return;

                                // Toggle the underline
                                if ((font.Style & FontStyle.Underline) == FontStyle.Underline)
                                    font.Style = font.Style & ~(font.Style & FontStyle.Underline);
                                else
                                    font.Style = font.Style | FontStyle.Underline;

                                automationObject.NameFont = font;

                                // Set the default
                                _defaultFont.Style = automationObject.NameFont.Style;

                                // Update the queued objects
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                                // Encapsulated objects do not
                                // have Name tags, this will throw
                                // an exception if no Name tag exists
                            }
                        }

                        // Runs for both branches before the repaint, including after a caught name
                        // tag exception.
                        _mainWindow.UpdateCommands();

                        annotationsControl.Viewer.Invalidate();
                    }
                }
            }
        }

        #endregion

        #endregion Helpers
    }
}
