/*
 * Draws an ellipse annotation labelled with its enclosed area. DrawObject lets the base class
 * paint the ellipse. It then formats Area with Precision optional decimals, followed by the
 * squared unit abbreviation, and centres that label inside Bounds. The label's rectangle is kept
 * in _textInvalidRec, and InvalidRectangle unions it in so repaints cover the text. Area converts
 * the bounding rectangle into MeasurementUnit through UnitConverter, which DpiX and DpiY also
 * feed. Serialization persists only the unit, the precision and the abbreviation.
 */
using System;
using System.Runtime.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using Leadtools.Annotations;

namespace Lead.Objects
{
    [Serializable]
    public class JaltatiaCustAnnEllipseObject : AnnEllipseObject
    {
        /// <summary>
        /// Unit into which Area converts the bounding rectangle; one of the three values persisted
        /// by GetObjectData.
        /// </summary>
        private AnnUnit _measurementUnit;
        /// <summary>
        /// Where the area label was last drawn; rewritten on every DrawObject and unioned into
        /// InvalidRectangle so a repaint covers the text as well as the outline.
        /// </summary>
        private RectangleF _textInvalidRec = new RectangleF();
        /// <summary>
        /// Font override; null makes the Font getter fall back to the base font and cache it here.
        /// </summary>
        private AnnFont _font = null;
        private AnnLength _gaugeLength = new AnnLength();
        /// <summary>
        /// Number of optional decimals in the area label; with 2 the format becomes {0:0.##}.
        /// </summary>
        private int _precision = 2;
        private bool _showGauge = false;
        private bool _showLength = false;
        private bool _showTickMarks = false;
        private AnnLength _tickMarksLength = new AnnLength();
        /// <summary>
        /// Stored without the squared suffix; UnitAbbreviation adds it on every read.
        /// </summary>
        private string _unitAbbrevation = "";

        public JaltatiaCustAnnEllipseObject()
            : base()
        {
        }

        /// <summary>
        /// Restores only unit, precision and abbreviation; gauge, tick-mark and show flags and the
        /// font are not read and keep their initial field values.
        /// </summary>
        protected JaltatiaCustAnnEllipseObject(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            _measurementUnit = (AnnUnit)info.GetValue("MeasurementUnitName", typeof(AnnUnit));
            _precision = info.GetInt32("PrecisionName");
            _unitAbbrevation = info.GetString("UnitAbbrevationName");
        }

        /// <summary>
        /// Writes under the same three names the serialization constructor reads; renaming one side
        /// alone stops saved objects from loading.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("MeasurementUnitName", _measurementUnit, typeof(AnnUnit));
            info.AddValue("PrecisionName", _precision);
            info.AddValue("UnitAbbrevationName", _unitAbbrevation);
        }

        protected override void DrawObject(Graphics graphics)
        {

            // The base draws the ellipse first, so the area label is painted on top of it.
            base.DrawObject(graphics);

            // The label is drawn only when BeginDraw returns a state; EndDraw is called with
            // whatever it returned either way.
            GraphicsState state = BeginDraw(graphics);
            if (state != null)
            {
                using (StringFormat sf = (StringFormat)StringFormat.GenericDefault.Clone())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;

                    // Font resolves through the Font property, so a font set on this object takes
                    // precedence over the base font.
                    using (System.Drawing.Font font = Font.Create(graphics, UnitConverter))
                    {
                        //calculating area and round on precision
                        float area = Area;

                        // Builds a custom numeric format with one optional digit per precision
                        // step: precision 2 gives {0:0.##}, so 12.3456 prints as 12.35 and 12.5
                        // prints as 12.5 because trailing zeros are dropped.
                        string areaFormat = "{0:0.";
                        for (int i = 0; i != _precision; ++i)
                        {
                            areaFormat+= "#";
                        }
                        areaFormat += "}";

                        string areaText = string.Format(areaFormat, area);
                            // UnitAbbreviation already ends in ², so mm shows as mm².
                            areaText += UnitAbbreviation;
                            areaText = LeadManager.Manager.localizedString2("LeadManager_MeasAreaIs", "a:") + areaText;
                        // The width is measured on the label with the characters 50 appended by
                        // string concatenation, so the rectangle is wider than the text; the
                        // height uses the label alone.
                        _textInvalidRec.Width = graphics.MeasureString(areaText + 50, font).Width;
                        _textInvalidRec.Height = graphics.MeasureString(areaText, font).Height;
                        // Centres the label on Bounds: for Bounds (100,100,200,80) and a 60 by 14
                        // label, X = 100+100-30 = 170 and Y = 100+40-7 = 133.
                        _textInvalidRec.X = Bounds.X + Bounds.Width / 2 - _textInvalidRec.Width / 2;
                        _textInvalidRec.Y = Bounds.Y + Bounds.Height / 2 - _textInvalidRec.Height / 2;
                        // The text is filled in the pen colour rather than TextColor, so it
                        // matches the outline.
                        using (Brush brush = new SolidBrush(Pen.Color))
                        {
                            graphics.DrawString(areaText, font, brush, _textInvalidRec, sf);
                        }
                    }
                }
            }
            EndDraw(graphics, state);
        }

        /// <summary>
        /// Ellipse area π·a·b from the semi-axes of the bounding rectangle converted into
        /// MeasurementUnit: a 4 by 2 rectangle gives 2·1·π ≈ 6.28.
        /// </summary>
        public float Area
        {
            get
            {
                float halfWidth = BoundingRectangle.ConvertedWidth(UnitConverter, MeasurementUnit)/2;
                float halfHeight = BoundingRectangle.ConvertedHeight(UnitConverter, MeasurementUnit)/2;
                float area = (float)(halfWidth * halfHeight * Math.PI);
                return area;
            }
        }
        /// <summary>
        /// Also covers the label from the last draw, so moving or resizing the object clears the
        /// old text along with the outline.
        /// </summary>
        public override Rectangle InvalidRectangle
        {
            get
            {
                return Rectangle.Union(base.InvalidRectangle, Rectangle.Round(_textInvalidRec));
            }
        }

        public override Color TextColor
        {
            get
            {
                return base.TextColor;
            }
            set
            {
                base.TextColor = value;
            }
        }
        public override bool SupportsFont
        {
            get
            {
                return true;
            }
        }
        public override AnnPen Pen
        {
            get
            {
                return base.Pen;
            }
            set
            {
                base.Pen = value;
            }
        }
        public override AnnBrush Brush
        {
            get
            {
                return base.Brush;
            }
            set
            {
                base.Brush = value;
            }
        }
        /// <summary>
        /// Copies the base font into _font on first read; from then on this object keeps that font
        /// until the setter replaces it.
        /// </summary>
        public override AnnFont Font
        {
            get
            {
                if (_font == null)
                {
                    _font = base.Font;
                }
                return _font;
            }
            set
            {
                _font = value;
            }
        }

        /// <summary>
        /// Factory the annotation framework calls when it needs a fresh instance of this type.
        /// </summary>
        protected override AnnObject Create()
        {
            return new JaltatiaCustAnnEllipseObject();
        }

        #region IAnnRulerObject Members
        /// <summary>
        /// DPI goes straight into UnitConverter, so it changes the conversion Area relies on.
        /// </summary>
        public float DpiX
        {
            get
            {
                return UnitConverter.DpiX;
            }
            set
            {
                UnitConverter.DpiX = value;
            }
        }

        public float DpiY
        {
            get
            {
                return UnitConverter.DpiY;
            }
            set
            {
                UnitConverter.DpiY = value;
            }
        }

        /// <summary>
        /// The gauge, tick-mark and show flags are only stored and returned; DrawObject reads none
        /// of them.
        /// </summary>
        public AnnLength GaugeLength
        {
            get
            {
                return _gaugeLength;
            }
            set
            {
                _gaugeLength = value;
            }
        }

        public AnnUnit MeasurementUnit
        {
            get
            {
                return _measurementUnit;
            }
            set
            {
                _measurementUnit = value;
            }
        }

        public int Precision
        {
            get
            {
                return _precision;
            }
            set
            {
                _precision = value;
            }
        }

        /// <summary>
        /// Always reports false.
        /// </summary>
        public bool RulerImplemented
        {
            get
            {
                return false;
            }
        }

        public bool ShowGauge
        {
            get
            {
                return _showGauge;
            }
            set
            {
                _showGauge = value;
            }
        }

        public bool ShowLength
        {
            get
            {
                return _showLength;
            }
            set
            {
                _showLength = value;
            }
        }

        public bool ShowTickMarks
        {
            get
            {
                return _showTickMarks;
            }
            set
            {
                _showTickMarks = value;
            }
        }

        public AnnLength TickMarksLength
        {
            get
            {
                return _tickMarksLength;
            }
            set
            {
                _tickMarksLength = value;
            }
        }

        /// <summary>
        /// Assign the plain linear abbreviation, such as mm, which reads back as mm²; serialization
        /// uses the raw field, so the suffix is never stored.
        /// </summary>
        public string UnitAbbreviation
        {
            get
            {
                return _unitAbbrevation + "²";
            }
            set
            {
                _unitAbbrevation = value;
            }
        }
        #endregion


    }
}
