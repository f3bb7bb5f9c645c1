/*
 * Adds style, unit, paste, crop, camera and tint operations to LeadManager, working on the active
 * annotations control. Style properties read from the selected edit object and fall back to shared
 * defaults (_defaultFont, _defaultTextColor, _defaultFillColor, _defaultPen). Their setters change
 * the selection, update the default, call UpdateAllObjects and _mainWindow.UpdateCommands, then
 * invalidate the viewer. In the live camera path, prepareLiveAnnotationForm keeps its image in
 * liveRasterImage, and the update and get methods copy frames into and out of it until
 * invalidateLiveAnnotationForm clears it. createStillAnnotationForm builds a one-off form, fills
 * it, saves it and reports the acquisition.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Leadtools;
using Leadtools.WinForms;
using Leadtools.Annotations;
using Lead.UI;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Core;
namespace Lead
{
    using System.Drawing.Printing;
    using Leadtools.Demos;
    using Leadtools.Demos.Annotations;
    using Leadtools.Demos.Image;
    using Lead.Objects;
    using Print;
    using Leadtools.ImageProcessing.Effects;
    using System.Drawing.Imaging;
    using Leadtools.WinForms.CommonDialogs.File;
    using static DevComponents.Editors.IntegerInput;

    public partial class LeadManager
    {
        /// <summary>
        /// Plain holder of three strings: a comment, a value and a unit. It has no behaviour.
        /// </summary>
        public class measData
        {
            public string Comment;
            public string Value;
            public string Unit;
        }

        #region Fields

        /// <summary>
        /// Static map, shared by every LeadManager, from linear unit to its display text. SetUnit
        /// searches its values and GetUnit searches its keys, so while it is empty GetUnit returns
        /// null and SetUnit changes nothing.
        /// </summary>
        private static Dictionary<AnnUnit, string> _availableUnits = new Dictionary<AnnUnit, string>();
        /// <summary>
        /// Angular counterpart of _availableUnits, used for protractor objects by SetUnit and
        /// GetAngularUnit.
        /// </summary>
        private static Dictionary<AnnAngularUnit, string> _availableAngleUnits = new Dictionary<AnnAngularUnit, string>();

        /// <summary>
        /// The bounds are written as float literals and widened to double, so each holds the
        /// nearest float value (0.01f is about 0.0099999998) rather than the exact decimal.
        /// </summary>
        private static readonly double _minimumScaleFactor = 0.01f;
        private static readonly double _maximumScaleFactor = 10.9f;
        #endregion

        /// <summary>
        /// Custom object kinds numbered from 1000 upward, one value for each shape.
        /// </summary>
        private enum CustomObjects : int
        {
            P3Circle = 1000,
            TwoP3Circle = 1001,
            PointLine = 1002,
            TwoLine = 1003,
            Ellipse = 1004,
        }

        /// <summary>
        /// Reports and changes strikeout on the selection's font. Objects that take no font use
        /// their name font instead.
        /// </summary>
        public bool FontStrikeout
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    // Return current selection or default font if nothing is selected
                    AnnAutomation automation = tab.Automation;
                    AnnObject editObject = automation.CurrentEditObject;
                    if (editObject != null)
                    {
                        // Only objects with SupportsFont have a text font. Any other object is
                        // tried through NameFont.
                        if (editObject.SupportsFont)
                        {
                            AnnFont font = editObject.Font;
                            return (font.Style & FontStyle.Strikeout) == FontStyle.Strikeout;
                        }
                        else
                        {
                            try
                            {
                                AnnFont font = editObject.NameFont;
                                return (font.Style & FontStyle.Strikeout) == FontStyle.Strikeout;
                            }
                            catch (Exception)
                            {
                                // Objects without a name tag throw here; the default is returned
                            }
                        }
                    }
                }
                // Used when there is no tab, no selection, or the name font could not be read.
                return (_defaultFont.Style & FontStyle.Strikeout) == FontStyle.Strikeout;
            }

            // Acts only when a selection exists. With nothing selected, neither the default font
            // nor the view changes.
            set
            {
                // Set current selection and default font
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnAutomation automation = tab.Automation;
                    AnnObject editObject = automation.CurrentEditObject;
                    if (editObject != null)
                    {
                        if (editObject.SupportsFont)
                        {
                            AnnFont font = editObject.Font;
                            if ((font.Style & FontStyle.Strikeout) == FontStyle.Strikeout)
                            {
                                // Clears only the strikeout bit, so bold, italic and underline
                                // stay as they were.
                                font.Style &= ~(font.Style & FontStyle.Strikeout);
                            }
                            else
                            {
                                font.Style |= FontStyle.Strikeout;
                            }
                            editObject.Font = font;
                            // The whole style is copied into the default font, so objects drawn
                            // later share the selection's other style bits as well.
                            _defaultFont.Style = editObject.Font.Style;
                            UpdateAllObjects();
                        }
                        else
                        {
                            // A failure reading or writing the name font is swallowed here. The
                            // commands and viewer below are still refreshed.
                            try
                            {
                                AnnFont font = editObject.NameFont;
                                if ((font.Style & FontStyle.Strikeout) == FontStyle.Strikeout)
                                {
                                    font.Style &= ~(font.Style & FontStyle.Strikeout);
                                }
                                else
                                {
                                    font.Style |= FontStyle.Strikeout;
                                }
                                editObject.NameFont = font;
                                _defaultFont.Style = editObject.NameFont.Style;
                                UpdateAllObjects();
                            }
                            catch (Exception)
                            {
                            }
                        }
                        // Runs for any selection, whether or not the font was actually changed, so
                        // the toolbar and canvas show the current state.
                        _mainWindow.UpdateCommands();
                        tab.Viewer.Invalidate();
                    }
                }
            }
        }



        /// <summary>
        /// Builds the font size list for the selection as text: the default sizes plus the
        /// selection's own size, sorted numerically. With no tab or no selection, or when the name
        /// font cannot be read, the list is empty.
        /// </summary>
        public List<string> FontSizes
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                List<string> sizes = new List<string>();
                if (tab != null)
                {
                    // Return current selection or default font if nothing is selected
                    float sizeFactor = 1;
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null)
                    {
                        if (editObject.SupportsFont)
                        {
                            AnnFont font = editObject.Font;
                            AnnUnit unit = font.Size.Unit;
                            if (unit == AnnUnit.Point)
                            {
                                sizeFactor = 1;
                            }
                            // Each default size is turned to text with float.ToString, which uses
                            // the current culture. StringComparer parses it back the same way.
                            foreach (float size in DefaultFontSizes)
                            {
                                sizes.Add((size * sizeFactor).ToString());
                            }
                            // A size that is not a default is added once. For example, a 9 pt font
                            // yields 6, 8, 9, 10, 12, 14, 24, 48, 72 after sorting.
                            string fontSize = (font.Size.Value * sizeFactor).ToString();
                            if (!sizes.Contains(fontSize))
                                sizes.Add(fontSize);
                        }
                        else
                        {
                            try
                            {
                                AnnFont font = editObject.NameFont;
                                AnnUnit unit = font.Size.Unit;
                                if (unit == AnnUnit.Point)
                                {
                                    sizeFactor = 1;
                                }
                                foreach (float size in DefaultFontSizes)
                                {
                                    sizes.Add((size * sizeFactor).ToString());
                                }
                                string fontSize = (font.Size.Value * sizeFactor).ToString();
                                if (!sizes.Contains(fontSize))
                                    sizes.Add(fontSize);
                            }
                            catch (Exception)
                            {
                                // Objects without a name tag throw here; the list stays empty
                            }
                        }
                    }
                }

                // Sorts by numeric value. A plain string sort would place "10" and "12" before
                // "6".
                sizes.Sort(new StringComparer());
                return sizes;
            }
        }

        /// <summary>
        /// Builds a new list on every read, so callers cannot change the defaults.
        /// </summary>
        private List<float> DefaultFontSizes
        {
            get
            {
                return new List<float>() { 6f, 8f, 10f, 12f, 14f, 24f, 48f, 72f };
            }
        }

        /// <summary>
        /// Text colour of the selection when it supports a font; otherwise the default text colour.
        /// </summary>
        public Color TextColor
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                Color result = _defaultTextColor;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsFont)
                    {
                        result = editObject.TextColor;
                    }
                }

                return result;
            }
            // The selection is changed only when it supports a font, but the default text colour
            // is updated whenever a tab is active. Later objects take the new colour even with
            // nothing selected.
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject textObject = tab.Automation.CurrentEditObject;
                    if (textObject != null && textObject.SupportsFont)
                    {
                        textObject.TextColor = value;
                        _mainWindow.updateColorFont(value);
                    }
                    _defaultTextColor = value;
                    // Update all the list items
                    UpdateAllObjects();
                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Reads the colour of a solid brush only. With a non-solid brush, no brush, or no
        /// selection, the default is returned.
        /// </summary>
        public Color FillColor
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                Color result = _defaultFillColor;
                if (tab != null)
                {
                    // Return current selection or default fill color if nothing is selected
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsBrush)
                    {
                        if (editObject.Brush is AnnSolidBrush)
                        {
                            result = (editObject.Brush as AnnSolidBrush).Color;
                        }
                    }
                }
                // Reading this property also stores the result as the default and pushes it to the
                // main window's fill control. A read while an object is selected makes that
                // object's colour the default.
                _defaultFillColor = result; // Update the default fill color
                _mainWindow.updateColorFill(result);
                return result;
            }

            set
            {

                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    // Set the current selection and default fill color
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    // A missing brush becomes a solid brush of the chosen colour, and an existing
                    // solid brush is recoloured. Other brush types are left unchanged.
                    if (editObject != null && editObject.SupportsBrush)
                    {
                        if (editObject.Brush == null)
                            editObject.Brush = new AnnSolidBrush(value);
                        else if (editObject.Brush is AnnSolidBrush)
                        {
                            (editObject.Brush as AnnSolidBrush).Color = value;
                        }
                        // Transparent is treated as no fill: the brush just set is removed,
                        // leaving the object unfilled.
                        if (value == System.Drawing.Color.Transparent)
                        {
                            editObject.Brush = null;
                        }
                        _mainWindow.updateColorFill(value);
                    }

                    _defaultFillColor = value; // Update the default fill color
                                               // Update all the list items
                    UpdateAllObjects();
                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Returns the selection's pen, or null when there is no tab, no selection, no pen support
        /// or no pen.
        /// </summary>
        private AnnPen LinePenGet()
        {
            AnnotationsControl tab = ActiveAnnotationsControl;
            if (tab != null)
            {
                AnnObject editObject = tab.Automation.CurrentEditObject;
                if (editObject != null && editObject.SupportsPen)
                {
                    if (editObject.Pen != null)
                        return editObject.Pen;
                }
            }
            return null;
        }

        /// <summary>
        /// Starts from the LineWeight property, which already reads the selection's pen and
        /// otherwise falls back to the default pen. Both therefore return the same width.
        /// </summary>
        private float LineWeightGet()
        {
            AnnotationsControl tab = ActiveAnnotationsControl;
            float lineWeight = LineWeight;
            if (tab != null)
            {
                AnnObject editObject = tab.Automation.CurrentEditObject;
                if (editObject != null && editObject.SupportsPen)
                {
                    if (editObject.Pen != null)
                        lineWeight = editObject.Pen.Width.Value;
                }
            }
            return lineWeight;
        }


        /// <summary>
        /// Pen colour of the selection, or the default pen's colour when the selection has no pen.
        /// </summary>
        public Color LineColor
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                Color result = _defaultPen.Color;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen != null)
                            result = editObject.Pen.Color;
                    }
                }
                return result;
            }
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        // An object with no pen is given _defaultPen. The default's colour is
                        // changed only afterwards, at the end of this setter.
                        if (editObject.Pen == null)
                        {
                            editObject.Pen = _defaultPen;
                        }
                        else
                        {
                            // The pen is read, changed and assigned back, so the object takes the
                            // new colour through its own setter.
                            AnnPen pen = editObject.Pen;
                            pen.Color = value;
                            editObject.Pen = pen;
                        }
                        // The name text is recoloured along with the line, so a label matches its
                        // outline.
                        editObject.NameForeColor = value;
                        // Transparent is treated as no outline: the pen is removed after the name
                        // colour was set.
                        if (value == System.Drawing.Color.Transparent)
                        {
                            editObject.Pen = null;
                        }
                        _mainWindow.updateColorLine(value);
                    }
                    // Updated whenever a tab is active, so new objects use this colour even when
                    // nothing is selected.
                    _defaultPen.Color = value; // Update the default pen color
                                               // Update all the list items
                    UpdateAllObjects();

                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Width value of the selection's pen, or of the default pen. Only the number is read; its
        /// length unit is not considered.
        /// </summary>
        public float LineWeight
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                float result = _defaultPen.Width.Value;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen != null)
                            result = editObject.Pen.Width.Value;
                    }
                }
                return result;
            }
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen == null)
                        {
                            editObject.Pen = _defaultPen;
                        }
                        else
                        {
                            // The width length is read, given the new value and written back
                            // through pen and object in turn, so only the number changes and its
                            // unit is kept.
                            AnnPen pen = editObject.Pen;
                            AnnLength len = pen.Width;
                            len.Value = value;
                            pen.Width = len;
                            editObject.Pen = pen;
                        }
                    }
                    // The same read, change and write-back updates the default pen. This runs even
                    // with no selection.
                    AnnLength len1 = _defaultPen.Width;
                    len1.Value = value;
                    _defaultPen.Width = len1; // Update the default pen width
                    // Update all the list items
                    UpdateAllObjects();

                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Dash style of the selection's pen, or of the default pen.
        /// </summary>
        public DashStyle LineDash
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                DashStyle result = _defaultPen.DashStyle;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen != null)
                            result = editObject.Pen.DashStyle;
                    }
                }
                return result;
            }
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen == null)
                        {
                            // When no pen exists a black pen is made to take the chosen dash
                            // style. The caps below only create the pen.
                            AnnPen pen = new AnnPen(System.Drawing.Color.Black, new AnnLength());
                            pen.DashStyle = value;
                            editObject.Pen = pen;
                        }
                        else
                        {
                            AnnPen pen = editObject.Pen;
                            pen.DashStyle = value;
                            editObject.Pen = pen;
                        }
                    }
                    // New objects take this dash style whether or not a selection was changed.
                    _defaultPen.DashStyle = value; // Update the default pen dash style
                                                   // Update all the list items
                    UpdateAllObjects();

                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Start cap of the selection's pen. With no selection or no pen it reports NoAnchor; it
        /// does not read from the default pen.
        /// </summary>
        public LineCap StartCap
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                LineCap result = LineCap.NoAnchor;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen != null)
                            result = editObject.Pen.StartCap;
                    }
                }
                return result;
            }
            // Unlike the other pen setters, this leaves the default pen unchanged, so it affects
            // only the current selection.
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen == null)
                        {
                            editObject.Pen = new AnnPen(System.Drawing.Color.Black, new AnnLength());
                        }
                        else
                        {
                            AnnPen pen = editObject.Pen;
                            pen.StartCap = value;
                            editObject.Pen = pen;
                        }
                    }

                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// End cap of the selection's pen, or NoAnchor when there is none. It is read the same way
        /// as StartCap.
        /// </summary>
        public LineCap EndCap
        {
            get
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                LineCap result = LineCap.NoAnchor;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen != null)
                            result = editObject.Pen.EndCap;
                    }
                }
                return result;
            }
            // Like StartCap, this changes only the selection and never the default pen.
            set
            {
                AnnotationsControl tab = ActiveAnnotationsControl;
                if (tab != null)
                {
                    AnnObject editObject = tab.Automation.CurrentEditObject;
                    if (editObject != null && editObject.SupportsPen)
                    {
                        if (editObject.Pen == null)
                        {
                            editObject.Pen = new AnnPen(System.Drawing.Color.Black, new AnnLength());
                        }
                        else
                        {
                            AnnPen pen = editObject.Pen;
                            pen.EndCap = value;
                            editObject.Pen = pen;
                        }
                    }

                    _mainWindow.UpdateCommands();
                    tab.Viewer.Invalidate();
                }
            }
        }

        /// <summary>
        /// Sets the linear or angular unit of the selection from its display text. The text is
        /// compared exactly with the map values, and every matching entry is assigned, so if two
        /// entries share a text the last one wins. Unknown text and other object kinds leave the
        /// units unchanged.
        /// </summary>
        public void SetUnit(string unitStr)
        {
            AnnotationsControl tab = ActiveAnnotationsControl;
            if (tab != null)
            {
                AnnObject editObject = tab.Automation.CurrentEditObject;
                // Protractors measure angles, so only their text is matched against the angular
                // map.
                if (editObject is IAnnProtractorObject)
                {
                    foreach (var pair in _availableAngleUnits)
                    {
                        if (pair.Value.Equals(unitStr))
                        {
                            AngularUnit = pair.Key;
                        }
                    }
                }
                else if (editObject is IAnnRulerObject || editObject is JaltatiaCustAnnEllipseObject)
                {
                    foreach (var pair in _availableUnits)
                    {
                        if (pair.Value.Equals(unitStr))
                        {
                            Unit = pair.Key;
                        }
                    }
                }
                else if (editObject is AnnPolylineObject)
                {
                    foreach (var pair in _availableUnits)
                    {
                        if (pair.Value.Equals(unitStr))
                        {
                            Unit = pair.Key;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Finds AngularUnit in the angular map and returns localized text for degrees or radians,
        /// passing the map's text with the resource key. It returns null when the unit is missing
        /// from the map or is neither of those two.
        /// </summary>
        public string GetAngularUnit()
        {
            AnnAngularUnit angUnit = AngularUnit;
            foreach (var pair in _availableAngleUnits)
            {
                if (pair.Key == angUnit)
                {
                    switch (pair.Key)
                    {
                        case AnnAngularUnit.Degree:
                            return _mainWindow.localizedString2("LeadManager_AngularUnitDegree", pair.Value); //"Degree (º)";
                        case AnnAngularUnit.Radian:
                            return _mainWindow.localizedString2("LeadManager_AngularUnitRadian", pair.Value); //"Radian (rad)";
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the display text of the unit the selection uses. Protractors return their
        /// angular text; everything else returns the linear Unit's text from the map, or null when
        /// it is missing.
        /// </summary>
        public string GetUnit()
        {
            AnnotationsControl tab = ActiveAnnotationsControl;
            if (tab != null)
            {
                AnnObject editObject = tab.Automation.CurrentEditObject;
                if (editObject is IAnnProtractorObject)
                {
                    return GetAngularUnit();
                }
            }
            AnnUnit u = Unit;
            foreach (var pair in _availableUnits)
            {
                if (pair.Key == u)
                {
                    return pair.Value;
                }
            }
            return null;
        }

        /// <summary>
        /// Paste a new image and create RasterImageView off it. 
        /// Use the clipboard as the source.
        /// </summary>
        public void PasteNewImage()
        {
            // The wait cursor is shown for the paste and the creation of the new form, and is
            // restored when the block ends.
            using (new WaitCursor())
            {
                RasterImage _image = RasterClipboard.Paste(_mainWindow);
                if (_image != null)
                {
                    if (_image.HasRegion)
                    {
                        // A region carried over from the clipboard is cleared, so the new document
                        // starts with no selection region.
                        _image.MakeRegionEmpty();
                    }

                    // The pasted image opens as a new annotation form in the theme colour.
                    NewAnnotationForm(_image, null, preferedThemeColor);
                }
            }
        }

        /// <summary>
        /// Replaces the active image with either its region's bounding rectangle or the visible
        /// floater. When there is neither, only the commands are refreshed.
        /// </summary>
        public void Crop()
        {
            AnnotationsControl tab = ActiveAnnotationsControl;
            // The crop acts on a region or a visible floater, only one of them: the region takes
            // precedence.
            if (tab.Viewer.Image.HasRegion)
            {
                // The image is cut to the region's bounds, and the region is dropped with the rest.
                Rectangle regionBounds = tab.Viewer.Image.GetRegionBounds(null);
                tab.Viewer.Image.MakeRegionEmpty();
                new CropCommand(regionBounds).Run(tab.Viewer.Image);
            }
            else if (tab.Viewer.FloaterVisible && tab.Viewer.FloaterImage != null)
            {
                // Interaction is switched off before the image is swapped, so any floater tool in
                // progress stops acting on the viewer.
                tab.Viewer.InteractiveMode = RasterViewerInteractiveMode.None;
                // The viewer is cleared before the floater is assigned as its image, and the
                // floater is then released so it is no longer shown on top.
                tab.Viewer.Image = null;

                tab.Viewer.Image = tab.Viewer.FloaterImage;

                tab.Viewer.FloaterImage = null;
            }
            _mainWindow.UpdateCommands();
        }

        /// <summary>
        /// Creates an annotations control sized for a camera frame, wires it into the manager and
        /// shows it. It returns the control's image, or null when the camera view could not be
        /// initialized. In that case the control is neither hooked up nor shown.
        /// </summary>
        public RasterImage prepareCameraAnnotationFormEx(int width, int height, int bpp, int dpi, string captionName, ExtraInfo extraInfo, Color preferedThemeColor, ImageSource imageSource, bool showBehind)
        {
            AnnotationsControl documentInfo = new AnnotationsControl(preferedThemeColor);
            documentInfo.ImageSource = imageSource;
            RasterImage _image = documentInfo.initializeCameraView(width, height, bpp, dpi, _paintProperties, _interactiveMode, captionName);
            // Extra info is attached before the null check, so it is set even on a control that
            // ends up unused.
            documentInfo.ExtraInfo = extraInfo;
            if (_image == null)
            {
                return null;
            }

            // Annotation automation is switched on only for a successfully initialized control,
            // before its mouse handlers are attached.
            documentInfo.Automation.Active = true;
            documentInfo.Viewer.UseDpi = _useDpi;

            // Hook the viewer mouse events
            documentInfo.Viewer.MouseWheel += new MouseEventHandler(onMouseWheel);

            // These are the same handlers used for every viewer, so camera forms respond to zoom,
            // clicks and moves like other documents.
            documentInfo.Viewer.MouseDoubleClick += new MouseEventHandler(onMouseDoubleClick);
            documentInfo.Viewer.MouseMove += new MouseEventHandler(onMouseMove);
            documentInfo.Viewer.MouseClick += new MouseEventHandler(onMouseClick);

            // Create a new image panel viewer
            _panViewer.PanViewer = new RasterImagePanViewer();
            // The shared pan viewer is pointed at the new viewer and recoloured with the theme, so
            // it follows the camera form from now on.
            _panViewer.PanViewer.Viewer = documentInfo.Viewer;
            _panViewer.PanViewer.BorderStyle = BorderStyle.None;
            _panViewer.PanViewer.Viewer.UseDpi = _useDpi;
            _panViewer.PanViewer.RectangleColor = preferedThemeColor;
            _panViewer.PanViewer.ForeColor = preferedThemeColor;

            // Show the new control
            _mainWindow.Show(documentInfo, !showBehind);

            // The new view starts fitted to its window.
            _leadManager.SizeMode("Fit");
            _mainWindow.UpdateCommands();

            return _image;
        }

        /// <summary>
        /// Copies one caller frame into the live image. It does nothing when no live form exists or
        /// when the length is not the unpadded frame size.
        /// </summary>
        public void updateCameraAnnotationForm(uint dataLength, IntPtr byteRow)
        {
            if (null == liveRasterImage)
            {
                return;
            }
            // Bytes of pixel data in one unpadded row, as the caller's buffer is laid out. This
            // can be fewer than the image's BytesPerLine.
            int rowBytes = liveRasterImage.Width * liveRasterImage.BitsPerPixel / 8;


            // Accepts the buffer only when its length equals width*height*bpp/8 exactly: rows
            // without padding, so for 24 bpp, width 101 and height 10 the buffer holds 3030 bytes
            // while the image's own rows are BytesPerLine (304) bytes long.
            if (liveRasterImage.Height * liveRasterImage.Width * liveRasterImage.BitsPerPixel / 8 != dataLength)
            {
                return;
            }

            // Writes the image row by row, each from its place in the caller's unpadded buffer.
            for (int row = 0; row < liveRasterImage.Height; row++)
                liveRasterImage.SetRowColumn(row, 0, new IntPtr(byteRow.ToInt64() + row * rowBytes), rowBytes);
        }

        /// <summary>
        /// Copies the live image out to the caller's buffer. It returns false when there is no live
        /// form or the length differs, and true after the copy. For 640×480 at 24 bpp the buffer
        /// must be exactly 921600 bytes.
        /// </summary>
        public bool getDataCameraAnnotationForm(uint dataLength, IntPtr byteRow)
        {
            if (null == liveRasterImage)
            {
                return false;
            }

            int rowBytes = liveRasterImage.Width * liveRasterImage.BitsPerPixel / 8;


            if (liveRasterImage.Height * liveRasterImage.Width * liveRasterImage.BitsPerPixel / 8 != dataLength)
            {
                return false;
            }

            // Reads the live frame row by row into the caller's buffer, without row padding.
            for (int row = 0; row < liveRasterImage.Height; row++)
                liveRasterImage.GetRowColumn(row, 0, new IntPtr(byteRow.ToInt64() + row * rowBytes), rowBytes);
            return true;
        }
        /// <summary>
        /// Creates a still-image form from a caller buffer. It returns 0 on success, 1 when the
        /// form could not be created, and 2 when any step throws. The steps run in order: create
        /// form, copy pixels, add the calibration bar, save, report the acquisition. A failure
        /// stops the steps that follow.
        /// </summary>
        public int createStillAnnotationForm(int width, int height, string captionName, int bitsPerPixel, IntPtr byteRow, int dpi, ExtraInfo extraInfo, ImageSource imgSrc, bool showBehind)
        {
            RasterImage still_image;
            try
            {
                still_image = prepareCameraAnnotationFormEx(width, height, bitsPerPixel, dpi, captionName, extraInfo, preferedThemeColor, imgSrc, showBehind);
            }
            catch (Exception)
            {
                return 2;
            }

            try
            {
                if (null == still_image)
                {
                    return 1;
                }

                // Unlike the live path, the buffer is copied in one block using the image's padded
                // line length. The caller must supply BytesPerLine × Height bytes, for example 304
                // × 10 = 3040 bytes for a 24 bpp image 101 pixels wide and 10 high.
                int rowBytes = still_image.BytesPerLine;

                still_image.SetRowColumn(0, 0, byteRow, rowBytes * still_image.Height);
            }
            catch (Exception)
            {
                return 2;
            }

            try
            {
                _mainWindow.insertCalibrationBar();
            }
            catch (Exception)
            {
                return 2;
            }

            try
            {
                // Extended focus and extended exposure images skip the fast save here. All other
                // sources are saved at once.
                switch (imgSrc)
                {
                    case ImageSource.ExtendedFocus:
                    case ImageSource.ExtendedExposure:
                        break;
                    default:
                        _mainWindow.imageFastSave();
                        break;
                }
            }
            catch (Exception)
            {
                return 2;
            }

            // Not wrapped in a try, so an exception here reaches the caller instead of returning
            // 2. Every source other than the two extended ones is reported as CameraStill.
            switch (imgSrc)
            {
                case ImageSource.ExtendedExposure:
                    _mainWindow.doneImageAcquisition(ImageSource.ExtendedExposure);
                    break;
                case ImageSource.ExtendedFocus:
                    _mainWindow.doneImageAcquisition(ImageSource.ExtendedFocus);
                    break;
                default:
                    _mainWindow.doneImageAcquisition(ImageSource.CameraStill);
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Clearing the reference makes the update and get methods return at once. The form itself
        /// is left as it is.
        /// </summary>
        public void invalidateLiveAnnotationForm()
        {
            liveRasterImage = null;
        }

        /// <summary>
        /// True between prepareLiveAnnotationForm and invalidateLiveAnnotationForm, as long as the
        /// preparation did not return null.
        /// </summary>
        public bool hasLiveAnnotationForm()
        {
            return liveRasterImage != null;
        }

        /// <summary>
        /// Stores the new form's image as the live target, or null if creation failed. Later frame
        /// copies go to this image.
        /// </summary>
        public Leadtools.RasterImage prepareLiveAnnotationForm(int width, int height, int bpp, int dpi, string captionName, ExtraInfo extraInfo)
        {
            liveRasterImage = prepareCameraAnnotationFormEx(width, height, bpp, dpi, captionName, extraInfo, preferedThemeColor, ImageSource.CameraLive, false);
            return liveRasterImage;
        }

        /// <summary>
        /// Tints the active image with one colour. Each pixel's brightest channel scales every
        /// channel of newColor, so the image keeps its shading in a single hue. It returns false
        /// when there is no image or the image is 48 bpp, and true otherwise.
        /// </summary>
        public bool forceColor(System.Drawing.Color newColor)
        {
            RasterImage image = ActiveAnnotationsControl.Viewer.Image;
            if (null == image)
            {
                return false;
            }

            int pixelWidth = image.Width;
            int pixelHeight = image.Height;
            // 48 bpp is turned away; a depth under 24 bits is made 24-bit first so it can take
            // the colour, and a 32-bit pixel keeps its fourth byte.
            switch (image.BitsPerPixel)
            {
                case 24:
                case 32:
                    break;
                case 48:
                    return false;
                default:
                    // Converts in place to 24-bit BGR without dithering, so, for example, an 8-bit
                    // grayscale image then has the three channels the loop below reads.
                    new ColorResolutionCommand(ColorResolutionCommandMode.InPlace, 24, RasterByteOrder.Bgr, RasterDitheringMethod.None, ColorResolutionCommandPaletteFlags.None, null).Run(image);
                    break;
            }
            // Measured after any conversion, so this is 3 or 4.
            int pixelBytes = image.BitsPerPixel / 8;
            int length = image.BytesPerLine * pixelHeight;
            byte[] pixelBuffer = new byte[length];
            // The whole image, padding included, is read into one buffer and written back as a
            // whole after the loop.
            image.GetRowColumn(0, 0, pixelBuffer, 0, length);

            byte B, G, R, M;
            int rowBytes = image.BytesPerLine;
            for (int row = 0; row < pixelHeight; row++)
            {
                // Stops each row at its last pixel, so padding bytes at the end of a line are
                // never treated as pixels. The condition i + 2 < rowEnd also needs all three
                // colour bytes to lie inside the row.
                int rowEnd = Math.Min(row * rowBytes + pixelWidth * pixelBytes, (row + 1) * rowBytes);
                for (int i = row * rowBytes; i + 2 < rowEnd; i += pixelBytes)
                {
                    B = pixelBuffer[i];
                    G = pixelBuffer[i + 1];
                    R = pixelBuffer[i + 2];

                    // M is the brightest of the three channels. A pixel (B 40, G 200, R 100) gives
                    // M = 200.
                    M = Math.Max(B, G);
                    M = Math.Max(M, R);

                    // Integer scaling by the target channel over 255, truncated. With M = 200 and
                    // target (R 255, G 128, B 0), the pixel becomes R 200, G 100, B 0.
                    pixelBuffer[i] = (byte)(M * newColor.B / 255);
                    pixelBuffer[i + 1] = (byte)(M * newColor.G / 255);
                    pixelBuffer[i + 2] = (byte)(M * newColor.R / 255);
                }
            }

            image.SetRowColumn(0, 0, pixelBuffer, 0, length);
            _mainWindow.UpdateCommands();
            return true;
        }
    }

    /// <summary>
    /// Orders numeric strings by value for FontSizes. Each string is parsed with float.Parse under
    /// the current culture, so text that is not a number throws.
    /// </summary>
    public class StringComparer : IComparer<string>
    {
        public int Compare(string x, string y)
        {
            float a = float.Parse(x), b = float.Parse(y);
            if (a < b)
                return -1;
            else if (a > b)
                return 1;
            else
                return 0;
        }
    }
}
