/*
 * Fits one circle through each of two point triples and measures the distance between the two
 * centres with an embedded ruler. DrawObject and GetGraphicsPath both convert the six points to
 * pixels. Each then turns every triple into a bounding square through GetEllipseRectangle, which
 * reorders the points via IsPerpendicular until CalcCircle gets finite, nonzero slopes. The path
 * holds the circles, and DrawObject places the ruler between the centres, drawing it only when
 * both circles resolve. The _ruler is shared state: style setters, Scale, Container and the
 * ruler-interface members all forward to it, and Clone gives the copy its own clone of it.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;

using Leadtools;
using Leadtools.Codecs;
using Leadtools.Annotations;

namespace Lead.Objects
{
	[Serializable]
    public class JaltatiaCustAnnTwoP3CircleObject : AnnObject, IAnnRulerObject
    {
        /// <summary>
        /// Unset points start Empty, so a triple resolves to a zero-width rectangle until its
        /// points are placed; _dpi is replaced from LeadManager on each draw that shows the ruler.
        /// </summary>
        public JaltatiaCustAnnTwoP3CircleObject() : base(true, true, true)
		{
            _firstPoint = AnnPoint.Empty;
            _secondPoint = AnnPoint.Empty;
            _thirdPoint = AnnPoint.Empty;
            _fourthPoint = AnnPoint.Empty;
            _fifthPoint = AnnPoint.Empty;
            _sixthPoint = AnnPoint.Empty;

            _ruler = new AnnRulerObject();
            _dpi = 180;
        }

        
        /// <summary>
        /// Reads the points and ruler written by GetObjectData; _dpi is not stored and stays 0
        /// until the next ruler draw sets it.
        /// </summary>
        protected JaltatiaCustAnnTwoP3CircleObject(SerializationInfo info, StreamingContext context)
               : base(info, context)
        {
            _firstPoint = (AnnPoint)info.GetValue("FirstPointName", typeof(AnnPoint));
            _secondPoint = (AnnPoint)info.GetValue("SecondPointName", typeof(AnnPoint));
            _thirdPoint = (AnnPoint)info.GetValue("ThirdPointName", typeof(AnnPoint));
            _fourthPoint = (AnnPoint)info.GetValue("FourthPointName", typeof(AnnPoint));
            _fifthPoint = (AnnPoint)info.GetValue("FifthPointName", typeof(AnnPoint));
            _sixthPoint = (AnnPoint)info.GetValue("SixthPointName", typeof(AnnPoint));
            _ruler = (AnnRulerObject)info.GetValue("RulerName", typeof(AnnRulerObject));
        }

        /// <summary>
        /// Persists the fields explicitly under fixed names, so their NonSerialized marks do not
        /// keep them out of the stream; the names must match the serialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("FirstPointName", _firstPoint, typeof(AnnPoint));
            info.AddValue("SecondPointName", _secondPoint, typeof(AnnPoint));
            info.AddValue("ThirdPointName", _thirdPoint, typeof(AnnPoint));
            info.AddValue("FourthPointName", _fourthPoint, typeof(AnnPoint));
            info.AddValue("FifthPointName", _fifthPoint, typeof(AnnPoint));
            info.AddValue("SixthPointName", _sixthPoint, typeof(AnnPoint));
            info.AddValue("RulerName", _ruler, typeof(AnnRulerObject));
        }


        /// <summary>
        /// The ruler set here is the one every forwarding member uses; it must not be null, because
        /// nearly every member dereferences it.
        /// </summary>
        public AnnRulerObject Ruler
        {
            get { return _ruler; }
            set { _ruler = value; }
        }


        /// <summary>
        /// Points are in the object's own units and are converted to pixels with UnitConverter
        /// before any geometry; First to Third define the first circle.
        /// </summary>
        public AnnPoint FirstPoint
        {
            get { return _firstPoint; }
            set { _firstPoint = value; }
        }
        public AnnPoint SecondPoint
        {
            get { return _secondPoint; }
            set { _secondPoint = value; }
        }
        public AnnPoint ThirdPoint
        {
            get { return _thirdPoint; }
            set { _thirdPoint = value; }
        }
        /// <summary>
        /// Fourth to Sixth define the second circle.
        /// </summary>
        public AnnPoint FourthPoint
        {
            get { return _fourthPoint; }
            set { _fourthPoint = value; }
        }
        public AnnPoint FifthPoint
        {
            get { return _fifthPoint; }
            set { _fifthPoint = value; }
        }
        public AnnPoint SixthPoint
        {
            get { return _sixthPoint; }
            set { _sixthPoint = value; }
        }



        protected override AnnObject Create()
        {
            return new JaltatiaCustAnnTwoP3CircleObject();
        }

        /// <summary>
        /// The copy gets the same points and a clone of this ruler, so DrawObject moving the copy's
        /// ruler leaves this object's ruler in place.
        /// </summary>
        public override object Clone()
        {
            JaltatiaCustAnnTwoP3CircleObject comm = base.Clone() as JaltatiaCustAnnTwoP3CircleObject;

            comm.FirstPoint = this.FirstPoint;
            comm.SecondPoint = this.SecondPoint;
            comm.ThirdPoint = this.ThirdPoint;
            comm.FourthPoint = this.FourthPoint;
            comm.FifthPoint = this.FifthPoint;
            comm.SixthPoint = this.SixthPoint;
            comm.Ruler = new AnnRulerObject();
            comm.Ruler = (AnnRulerObject)this.Ruler.Clone();
            return comm;
        }

        protected override void DrawObject(Graphics graphics)
        {
            PointF[] pts1 = new PointF[3] {
                                            FirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            SecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            ThirdPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
                                        };

            PointF[] pts2 = new PointF[3] {
                                            FourthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            FifthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            SixthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
                                        };
            // Maps pixel positions back through Transform; used for the ruler endpoints below.
            AnnTransformer annTransformer = new AnnTransformer(UnitConverter, Transform);

            // Each rectangle is the square around a fitted circle, in pixels; a width of 0 means
            // no circle.
            AnnRectangle rectClock = GetEllipseRectangle(pts1[0], pts1[1], pts1[2]);
            AnnRectangle rectCounterClock = GetEllipseRectangle(pts2[0], pts2[1], pts2[2]);

            // The base drawing comes before the ruler, so the ruler is painted on top.
            base.DrawObject(graphics);


            // A zero width means a circle could not be resolved (points missing, collinear or
            // degenerate). The ruler is then skipped because it lacks one of its centres.
            if (rectClock.Width != 0 && rectCounterClock.Width != 0)
            {
                // The ruler ends are the circle centres, taken as rectangle centres: a square at
                // (0,-1) sized 2 gives centre (1,0).
                _ruler.StartPoint = annTransformer.PointToPhysical(new AnnPoint(rectClock.Left + rectClock.Width / 2, rectClock.Top + rectClock.Height / 2));
                _ruler.EndPoint = annTransformer.PointToPhysical(new AnnPoint(rectCounterClock.Left + rectCounterClock.Width / 2, rectCounterClock.Top + rectCounterClock.Height / 2));

                // Style and unit are pushed into the ruler on every draw, so it follows this
                // object even if the ruler was changed directly.
                _ruler.Pen = Pen;
                _ruler.Font = Font;
                _ruler.MeasurementUnit = MeasurementUnit;
                if (_ruler.MeasurementUnit == AnnUnit.Micrometer)
                {
                    // For micrometres the abbreviation comes from LeadManager instead of the
                    // ruler's own.
                    _ruler.UnitAbbreviation = LeadManager.Manager.getMicron_workaround();
                }

               // The active DPI from LeadManager overrides DpiX and DpiY on every ruler draw, so
               // values set through those properties last only until then.
               _dpi = LeadManager.Manager.getActiveDpi();
               _ruler.DpiX = (float)_dpi;
               _ruler.DpiY = (float)_dpi;
               _ruler.Draw(graphics);
            }
        }

        #region Properties overrided by time drawing proterties

        public override System.Drawing.Color TextColor
        {
            get
            {
                return base.TextColor;
            }
            set
            {
                // Style setters also forward to the ruler, keeping its text, line and fill
                // consistent with the circles.
                _ruler.TextColor = value;
                base.TextColor = value;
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
                _ruler.Pen = value;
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
                _ruler.Brush = value;
                base.Brush = value;
            }
        }
        public override AnnFont Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                _ruler.Font = value;
                base.Font = value;
            }
        }
        public override AnnContainer Container
        {
            get
            {
                return base.Container;
            }
            set
            {
                // The ruler is given the same container as this object.
                _ruler.Container = value;
                base.Container = value;
            }
        }
        #endregion

        #region Public functions
        /// <summary>
        /// Scales the ruler with the object; its endpoints are also recomputed from the points on
        /// the next draw.
        /// </summary>
        public override void Scale(float sx, float sy, AnnPoint origin)
        {
            _ruler.Scale(sx, sy, origin);
            base.Scale(sx, sy, origin);
        }
        /// <summary>
        /// Outline path of the two circles: the first is added even when unresolved, as an empty
        /// rectangle, and the second only when its width is nonzero.
        /// </summary>
        public override GraphicsPath GetGraphicsPath(AnnGetGraphicsPathMode mode)
        {
            GraphicsPath gp = new GraphicsPath();

            PointF[] pts1 = new PointF[3] {
                                            FirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            SecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            ThirdPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
                                        };

            PointF[] pts2 = new PointF[3] {
                                            FourthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            FifthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                            SixthPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
                                        };

            AnnRectangle rectClock = GetEllipseRectangle(pts1[0], pts1[1], pts1[2]);
            AnnRectangle rectCounterClock = GetEllipseRectangle(pts2[0], pts2[1], pts2[2]);

            gp.AddEllipse(rectClock.ToRectangleF());

            if (rectCounterClock.Width != 0)
            {
                // StartFigure keeps the second ellipse a separate figure, not joined to the first.
                gp.StartFigure();
                gp.AddEllipse(rectCounterClock.ToRectangleF());
            }

            return gp;
        }

        /// <summary>
        /// Includes the ruler's area so its line and label are repainted too.
        /// </summary>
        public override Rectangle InvalidRectangle
        {
            get
            {
                return Rectangle.Union(base.InvalidRectangle, _ruler.InvalidRectangle);
            }
        }

        /// <summary>
        /// Tries the six orderings of the points and uses the first where IsPerpendicular is false,
        /// so CalcCircle sees finite, nonzero slopes. For (0,0),(2,0),(1,1), the first order has a
        /// horizontal segment, but (0,0),(1,1),(2,0) is accepted. If every ordering is rejected,
        /// the empty default rectangle is returned.
        /// </summary>
        protected AnnRectangle GetEllipseRectangle(PointF pt1, PointF pt2, PointF pt3)
        {
            AnnRectangle ellipseRect = new AnnRectangle();
            if (!IsPerpendicular(pt1, pt2, pt3))
            {
                ellipseRect = CalcCircle(pt1, pt2, pt3);

            }
            else if (!IsPerpendicular(pt1, pt3, pt2))
            {
                ellipseRect = CalcCircle(pt1, pt3, pt2);
            }
            else if (!IsPerpendicular(pt2, pt1, pt3))
            {
                ellipseRect = CalcCircle(pt2, pt1, pt3);
            }
            else if (!IsPerpendicular(pt2, pt3, pt1))
            {
                ellipseRect = CalcCircle(pt2, pt3, pt1);
            }
            else if (!IsPerpendicular(pt3, pt2, pt1))
            {
                ellipseRect = CalcCircle(pt3, pt2, pt1);
            }
            else if (!IsPerpendicular(pt3, pt1, pt2))
            {
                ellipseRect = CalcCircle(pt3, pt1, pt2);
            }

            return ellipseRect;
        }

        /// <summary>
        /// Finds the circle centre where the perpendicular bisectors meet, with m1 the slope of
        /// pt1-pt2 and m2 that of pt2-pt3. For (0,0),(1,1),(2,0): m1 = 1, m2 = -1, X =
        /// (0-1-3)/(2·(-2)) = 1, Y = -(1-0.5)/1 + 0.5 = 0, radius 1, giving a 2 by 2 square at
        /// (0,-1).
        /// </summary>
        private AnnRectangle CalcCircle(PointF pt1, PointF pt2, PointF pt3)
        {
            AnnRectangle rect = new AnnRectangle();
            PointF center = new PointF();

            double radius = -1;//Init radius
            const double epsilon = 0.0000001;

            //Calc center
            double v1Slope = (pt2.Y - pt1.Y);
            double v1Offset = (pt2.X - pt1.X);
            double v2Slope = (pt3.Y - pt2.Y);
            double v2Offset = (pt3.X - pt2.X);

            // A vertical first segment with a horizontal second one cannot go through the slope
            // formulas; the empty rectangle reports that no circle was found.
            if (Math.Abs(v1Offset) <= epsilon && Math.Abs(v2Slope) <= epsilon)
            {
                return rect;
            }

            double m1 = v1Slope / v1Offset;
            double m2 = v2Slope / v2Offset;

            // Equal slopes mean the three points lie on one line, so no circle passes through
            // them. Two coinciding points give a slope of 0/0 (NaN), and no circle either.
            if (Math.Abs(m1 - m2) <= epsilon || double.IsNaN(m1 - m2))
            {
                return rect;
            }

            center.X = (float)((m1 * m2 * (pt1.Y - pt3.Y) + m2 * (pt1.X + pt2.X) - m1 * (pt2.X + pt3.X)) / (2 * (m2 - m1)));
            // Y comes from the perpendicular bisector of pt1-pt2, which is why m1 must be nonzero
            // here.
            center.Y = (float)((-1) * ((center.X - (pt1.X + pt2.X) / 2) / (m1)) + (pt1.Y + pt2.Y) / 2);

            radius = GetDistance(center, pt1);

            //Return rectangle
            rect.Location = new AnnPoint((int)center.X - (int)radius, (int)center.Y - (int)radius);
            rect.Width = (int)(radius * 2);
            rect.Height = (int)(radius * 2);
            return rect;
        }

        private double GetDistance(PointF pt1, PointF pt2)
        {
            double distance = -1;

            double powVal1 = Math.Pow(pt2.X - pt1.X, 2);
            double powVal2 = Math.Pow(pt2.Y - pt1.Y, 2);

            distance = Math.Sqrt(powVal1 + powVal2);
            return distance;
        }

        /// <summary>
        /// Returns true when segment pt1-pt2 or pt2-pt3 has a near-zero rise or run, which would
        /// make a slope in CalcCircle zero or infinite. When both segments are horizontal it
        /// returns false, and CalcCircle's equal-slope check then rejects that ordering.
        /// </summary>
        private bool IsPerpendicular(PointF pt1, PointF pt2, PointF pt3)
        {
            double v1Slope = (pt2.Y - pt1.Y);
            double v1Offset = (pt2.X - pt1.X);
            double v2Slope = (pt3.Y - pt2.Y);
            double v2Offset = (pt3.X - pt2.X);
            const double epsilon = 0.0000001;

            if (Math.Abs(v1Slope) <= epsilon && Math.Abs(v2Slope) <= epsilon)
            {
                return false; // same line
            }
            else if (Math.Abs(v1Slope) <= epsilon)
            {
                return true; // v1Slope condition
            }
            else if (Math.Abs(v2Slope) <= epsilon)
            {
                return true; // v2 Slope condition
            }
            else if (Math.Abs(v1Offset) <= epsilon)
            {
                return true; //v1Offset condition
            }
            else if (Math.Abs(v2Offset) <= epsilon)
            {
                return true; //v2Offset condition
            }     
            return false;
        }
        #endregion

        #region IAnnRulerObject Members
        /// <summary>
        /// Every ruler-interface member delegates to _ruler, so the measurement settings live in
        /// the ruler and travel with it through serialization and Clone.
        /// </summary>
        public float DpiX
        {
            get
            {
                return _ruler.DpiX;
            }
            set
            {
                _ruler.DpiX = value;
            }
        }

        public float DpiY
        {
            get
            {
                return _ruler.DpiY;
            }
            set
            {
                _ruler.DpiY = value;
            }
        }

        public AnnLength GaugeLength
        {
            get
            {
                return _ruler.GaugeLength;
            }
            set
            {
                _ruler.GaugeLength = value;
            }
        }

        /// <summary>
        /// DrawObject copies this value back into the ruler each time, and for micrometres it swaps
        /// in LeadManager's abbreviation.
        /// </summary>
        public AnnUnit MeasurementUnit
        {
            get
            {
                return _ruler.MeasurementUnit;
            }
            set
            {
                _ruler.MeasurementUnit = value;
            }
        }

        public int Precision
        {
            get
            {
                return _ruler.Precision;
            }
            set
            {
                _ruler.Precision = value;
            }
        }

        public bool RulerImplemented
        {
            get
            {
                return _ruler.RulerImplemented;
            }
        }

        public bool ShowGauge
        {
            get
            {
                return _ruler.ShowGauge;
            }
            set
            {
                _ruler.ShowGauge = value;
            }
        }

        public bool ShowLength
        {
            get
            {
                return _ruler.ShowLength;
            }
            set
            {
                _ruler.ShowLength = value;
            }
        }

        public bool ShowTickMarks
        {
            get
            {
                return _ruler.ShowTickMarks;
            }
            set
            {
                _ruler.ShowTickMarks = value;
            }
        }

        public AnnLength TickMarksLength
        {
            get
            {
                return _ruler.TickMarksLength;
            }
            set
            {
                _ruler.TickMarksLength = value;
            }
        }

        public string UnitAbbreviation
        {
            get
            {
                return _ruler.UnitAbbreviation;
            }
            set
            {
                _ruler.UnitAbbreviation = value;
            }
        }

        public AnnRulerInternal annRulerInternal
        {
            get
            {
                return _ruler.annRulerInternal;
            }
            set
            {
                _ruler.annRulerInternal = value;
            }
        }
        #endregion

        #region Public properties
        public override bool SupportsFont
        {
            get
            {
                return true;
            }
        }
        #endregion

        #region Protected data members
        /// <summary>
        /// Marked NonSerialized, yet written and read explicitly by GetObjectData and the
        /// serialization constructor.
        /// </summary>
        [NonSerialized]
        protected AnnPoint _firstPoint;
        [NonSerialized]
        protected AnnPoint _secondPoint;
        [NonSerialized]
        protected AnnPoint _thirdPoint;
        [NonSerialized]
        protected AnnPoint _fourthPoint;
        [NonSerialized]
        protected AnnPoint _fifthPoint;
        [NonSerialized]
        protected AnnPoint _sixthPoint;
        [NonSerialized]
        protected AnnRulerObject _ruler;
        /// <summary>
        /// Last DPI taken from LeadManager in DrawObject; 180 until the first draw that shows the
        /// ruler.
        /// </summary>
        [NonSerialized]
        protected int _dpi;
        #endregion
    }
}
