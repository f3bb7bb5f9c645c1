using Lead.Objects;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.ImageProcessing;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace Lead.Objects
{
    /// <summary>
    /// Custom object that employes IAnnRulerObject and draws a circle from 3 points.
    /// </summary>
    [Serializable]
    public class AnnP3CircleObject : AnnObject, IAnnRulerObject
    {
        // points
        [NonSerialized] protected AnnPoint _firstPoint;
        /// <summary>
        /// The points and the ruler are marked NonSerialized and are written by GetObjectData under
        /// fixed keys instead.
        /// </summary>
        [NonSerialized] protected AnnPoint _secondPoint;
        [NonSerialized] protected AnnPoint _thirdPoint;

        [NonSerialized] protected AnnRulerObject _ruler;

        public AnnP3CircleObject()
            : base(true, true, true)
        {
            _firstPoint = AnnPoint.Empty;
            _secondPoint = AnnPoint.Empty;
            _thirdPoint = AnnPoint.Empty;

            // The ruler starts with its gauge hidden and a gauge length of zero. DrawObject places
            // it across the circle on every draw.
            _ruler = new AnnRulerObject();
            _ruler.ShowGauge = false;
            _ruler.GaugeLength = new AnnLength(0);
        }

        /// <summary>
        /// Deserialization Constructor
        /// </summary>
        protected AnnP3CircleObject(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // These keys must match the ones written in GetObjectData. Renaming a key breaks
            // loading marks that were saved earlier.
            _firstPoint = (AnnPoint)info.GetValue("FirstPointName", typeof(AnnPoint));
            _secondPoint = (AnnPoint)info.GetValue("SecondPointName", typeof(AnnPoint));
            _thirdPoint = (AnnPoint)info.GetValue("ThirdPointName", typeof(AnnPoint));
            _ruler = (AnnRulerObject)info.GetValue("RulerName", typeof(AnnRulerObject));
        }

        /// <summary>
        /// Override to serialize nonserializable variables
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            /* Add values for any variables that you want serialized to the container*/
            base.GetObjectData(info, context);

            // These keys are read back by the deserialization constructor and must stay identical.
            info.AddValue("FirstPointName", _firstPoint, typeof(AnnPoint));
            info.AddValue("SecondPointName", _secondPoint, typeof(AnnPoint));
            info.AddValue("ThirdPointName", _thirdPoint, typeof(AnnPoint));
            info.AddValue("RulerName", _ruler, typeof(AnnRulerObject));        
        }

        public AnnRulerObject Ruler
        {
            set { _ruler = value; }
            get { return _ruler; }
        }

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

        protected override AnnObject Create()
        {
            return new JaltatiaCustAnnP3CircleObject();
        }

        public override object Clone()
        {
            JaltatiaCustAnnP3CircleObject obj =
                base.Clone() as JaltatiaCustAnnP3CircleObject;

            obj.FirstPoint = FirstPoint;
            obj.SecondPoint = SecondPoint;
            obj.ThirdPoint = ThirdPoint;
            obj.Ruler = new AnnRulerObject();
            // The copy gets a ruler cloned from this one instead of sharing the same instance, so
            // later style changes to either object reach only its own ruler.
            obj.Ruler = (AnnRulerObject)Ruler.Clone();

            return obj;
        }

        public override Color TextColor
        {
            set
            {
                // Each style setter passes the value to the ruler first and then to the base, so
                // the ruler follows the circle's style. The getters read only the base.
                _ruler.TextColor = value;
                base.TextColor = value;
            }
            get
            {
                return base.TextColor;
            }
        }

        public override AnnPen Pen
        {
            set
            {
                _ruler.Pen = value;
                base.Pen = value;
            }
            get
            {
                return base.Pen;
            }
        }

        public override AnnBrush Brush
        {
            set
            {
                _ruler.Brush = value;
                base.Brush = value;
            }
            get
            {
                return base.Brush;
            }
        }

        public override AnnFont Font
        {
            set
            {
                _ruler.Font = value;
                base.Font = value;
            }
            get
            {
                return base.Font;
            }
        }

        public override AnnContainer Container
        {
            set
            {
                // The ruler is kept in the same container as the circle.
                _ruler.Container = value;
                base.Container = value;
            }
            get
            {
                return base.Container;
            }
        }

        public override void Scale(float sx, float sy, AnnPoint origin)
        {
            // The ruler is scaled together with the circle so the two stay in step.
            _ruler.Scale(sx, sy, origin);
            base.Scale(sx, sy, origin);
        }

        /// <summary>
        ///  Returns the union of the InvalidRectangle of the base object and of the RulerObject
        /// </summary>
        public override Rectangle InvalidRectangle
        {
            get
            {
                // The ruler's text can lie outside the circle, so a repaint has to cover both.
                return Rectangle.Union(base.InvalidRectangle, _ruler.InvalidRectangle);
            }
        }  

        /// <summary>
        /// Gets or sets the dots-per-inch resolution in the horizontal direction.
        /// </summary>
        public float DpiX
        {
            get { return _ruler.DpiX; }
            set { _ruler.DpiX = value;}
        }

        /// <summary>
        /// Gets or sets the dots-per-inch resolution in the vertical direction.
        /// </summary>
        public float DpiY
        {
            get { return _ruler.DpiY; }
            set { _ruler.DpiY = value; }
        }

        /// <summary>
        /// Gets or sets the length of the gauge.
        /// </summary>
        public AnnLength GaugeLength
        {
            get { return _ruler.GaugeLength; }
            set { _ruler.GaugeLength = value; }
        }

        /// <summary>
        /// Gets or sets the measurement unit that will be used when displaying any measurements.
        /// </summary>
        public AnnUnit MeasurementUnit
        {
            get { return _ruler.MeasurementUnit; }
            set { _ruler.MeasurementUnit = value; }
        }

        /// <summary>
        /// Gets or sets the number of decimals to print when displaying a length measurement is returned from GetMeasurementString.
        /// </summary>
        public int Precision
        {
            get { return _ruler.Precision; }
            set { _ruler.Precision = value; }
        }

        /// <summary>
        /// Gets a bool that specifies if ruler is implemented.
        /// </summary>
        public bool RulerImplemented
        {
            get { return _ruler.RulerImplemented; }
        }

        /// <summary>
        /// Gets or sets whether the gauge should be shown on the ruler.
        /// </summary>
        public bool ShowGauge
        {
            get { return _ruler.ShowGauge; }
            set { _ruler.ShowGauge = value; }
        }

        /// <summary>
        /// Gets or sets whether the length of the ruler should be shown on the ruler text or not.
        /// </summary>
        public bool ShowLength
        {
            get { return _ruler.ShowLength; }
            set { _ruler.ShowLength = value; }
        }

        /// <summary>
        /// Gets or sets whether the ruler tick marks should be shown on top of the ruler.
        /// </summary>
        public bool ShowTickMarks
        {
            get { return _ruler.ShowTickMarks; }
            set { _ruler.ShowTickMarks = value; }
        }

        /// <summary>
        /// Gets or sets the length between the tick marks on the ruler.
        /// </summary>
        public AnnLength TickMarksLength
        {
            get { return _ruler.TickMarksLength; }
            set { _ruler.TickMarksLength = value; }
        }

        /// <summary>
        /// Gets or sets the unit abbreviation.
        /// </summary>
        public string UnitAbbreviation
        {
            get {
                System.Diagnostics.Debug.WriteLine("Get unit " + _ruler.UnitAbbreviation);
                return _ruler.UnitAbbreviation;
            }
            set {
                System.Diagnostics.Debug.WriteLine("Set unit " + value);
                _ruler.UnitAbbreviation = value;
            }
        }

        /// <summary>
        /// This property is for internal use only and should not be used in your code or changed.
        /// </summary>
        public AnnRulerInternal annRulerInternal
        {
            get { return _ruler.annRulerInternal; }
            set { _ruler.annRulerInternal = value; }
        }

        public override bool SupportsFont
        {
            get
            {
                return true;
            }
        }

        protected override void DrawObject(Graphics graphics)
        {
            // The points are converted to pixels here, so the fitted rectangle is in pixels.
            // annTransformer converts its diameter ends with PointToPhysical.
            PointF[] p = new PointF[3]{
                FirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                SecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                ThirdPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
            };
            AnnTransformer annTransformer = new AnnTransformer(UnitConverter, Transform);
            AnnRectangle newRect = GetEllipseRectangle(p[0], p[1], p[2]);

            base.DrawObject(graphics);

            //draw the ruler across the circle, but only once the circle rectangle has a width
            if (newRect.Width != 0)
            {
                // Width stays 0 when the points coincide or are collinear, and then only the base
                // is drawn. The ruler runs along the horizontal diameter: a rectangle with left
                // 10, top 20 and width 40 gives ends (10,40) and (50,40), so the ruler measures
                // the diameter.
                Debug.WriteLine("left = " + newRect.Left + ", ua = " + _ruler.UnitAbbreviation);
                _ruler.StartPoint = annTransformer.PointToPhysical(new AnnPoint(newRect.Left, newRect.Top + newRect.Height / 2));
                _ruler.EndPoint = annTransformer.PointToPhysical(new AnnPoint(newRect.Left + newRect.Width, newRect.Top + newRect.Height / 2));
                // Pen and font are pushed again on every draw, so the ruler always matches the
                // circle.
                _ruler.Pen = Pen;
                _ruler.Font = Font;
                _ruler.MeasurementUnit = MeasurementUnit;
                // For microns the abbreviation is taken from LeadManager.Manager instead of the
                // ruler's own.
                if (_ruler.MeasurementUnit == AnnUnit.Micron)
                {
                    _ruler.UnitAbbreviation = LeadManager.Manager.getMicron_workaround();
                }
                _ruler.Draw(graphics);
            }
        }

        /// <summary>
        /// Creates an array of points to calculate the graphics path
        /// </summary>
        /// <param name="mode"></param>
        /// <returns></returns>
        public override GraphicsPath GetGraphicsPath(AnnGetGraphicsPathMode mode)
        {
            GraphicsPath gp = new GraphicsPath();

            PointF[] points = new PointF[3]{
                FirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                SecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                ThirdPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
            };
            // The path is the fitted circle rather than the three points.
            AnnRectangle newRect = GetEllipseRectangle(points[0], points[1], points[2]);
            gp.AddEllipse(newRect.ToRectangleF());


            return gp;
        }
        /// <summary>
        /// Determines the circle that passes through all 3 points. The points are tried
        /// in each order until one is found that IsPerpendicular does not reject, and the
        /// circle is then calculated from that order.
        /// </summary>
        /// <param name="pt1">First point on the circle</param>
        /// <param name="pt2">Second point on the circle</param>
        /// <param name="pt3">Third point on the circle</param>
        /// <returns>Rectangle object which bounds the circle we are drawing</returns>
        protected AnnRectangle GetEllipseRectangle(PointF pt1, PointF pt2, PointF pt3)
        {
            // If every order is rejected, this rectangle is returned unchanged.
            AnnRectangle newRect = new AnnRectangle();

            // The first accepted order wins. Later orders are tried only when a line in an earlier
            // order is horizontal or vertical.
            if (!IsPerpendicular(pt1, pt2, pt3))
            {
                newRect = CalcCircle(pt1, pt2, pt3);
            }
            else if (!IsPerpendicular(pt1, pt3, pt2))
            {
                newRect = CalcCircle(pt1, pt3, pt2);
            }
            else if (!IsPerpendicular(pt2, pt1, pt3))
            {
                newRect = CalcCircle(pt2, pt1, pt3);
            }
            else if (!IsPerpendicular(pt2, pt3, pt1))
            {
                newRect = CalcCircle(pt2, pt3, pt1);
            }
            else if (!IsPerpendicular(pt3, pt2, pt1))
            {
                newRect = CalcCircle(pt3, pt2, pt1);
            }
            else if (!IsPerpendicular(pt3, pt1, pt2))
            {
                newRect = CalcCircle(pt3, pt1, pt2);
            }
            return newRect;
        }

        /// <summary>
        /// Calculates the center and radius of the circle through the points from the slopes
        /// between them. Returns an empty rectangle when no circle can be calculated.
        /// </summary>
        /// <param name="pt1">First point on the circle</param>
        /// <param name="pt2">Second point on the circle</param>
        /// <param name="pt3">Third point on the circle</param>
        /// <returns>Rectangle object which bounds the circle we are drawing</returns>
        private AnnRectangle CalcCircle(PointF pt1, PointF pt2, PointF pt3)
        {
            AnnRectangle cirRect = new AnnRectangle();
            PointF cirOrig = new PointF();

            double radius = -1;
            double deltaPt1Y = pt2.Y - pt1.Y;
            double deltaPt1X = pt2.X - pt1.X;
            double deltaPt2Y = pt3.Y - pt2.Y;
            double deltaPt2X = pt3.X - pt2.X;
            // This tolerance is in pixels, since the callers pass pixel points.
            double const_dbl = 0.0000001;

            // Here pt1-pt2 is vertical and pt2-pt3 is horizontal, and both slopes below would be
            // unusable.
            if (Math.Abs(deltaPt1X) <= const_dbl && Math.Abs(deltaPt2Y) <= const_dbl)
            {
                return cirRect;
            }

            double m1 = deltaPt1Y / deltaPt1X;
            double m2 = deltaPt2Y / deltaPt2X;
            // Equal slopes mean the three points lie on one line, so no circle passes through them
            // and the empty rectangle is returned. Two coinciding points give a slope of 0/0 (NaN),
            // which no comparison catches, and no circle either.
            if (Math.Abs(m1 - m2) <= const_dbl || double.IsNaN(m1 - m2))
            {
                return cirRect;
            }

            // Center of the circle from the two slopes. Example: (3,4), (4,-3), (-5,0) give m1 =
            // -7 and m2 = -1/3, so the center is (0,0). The radius from pt1 is 5, giving a 10 by
            // 10 rectangle at (-5,-5).
            cirOrig.X = (float)((m1 * m2 * (pt1.Y - pt3.Y) + m2 * (pt1.X + pt2.X) - m1 * (pt2.X + pt3.X)) / (2 * (m2 - m1)));
            cirOrig.Y = (float)((-1) * (cirOrig.X - ((pt1.X + pt2.X) / 2)) / m1 + ((pt1.Y + pt2.Y) / 2));

            // The radius is measured from pt1; the other two points give the same value within
            // rounding.
            radius = GetDistance(cirOrig, pt1);

            cirRect.Location = new AnnPoint() { X = cirOrig.X - (float)radius, Y = cirOrig.Y - (float)radius };
            cirRect.Width = (float)(radius * 2);
            cirRect.Height = (float)(radius * 2);

            return cirRect;
        }

        /// <summary>
        /// create a distance variable from 1 point to another
        /// </summary>
        /// <param name="pt1"></param>
        /// <param name="pt2"></param>
        /// <returns></returns>
        private double GetDistance(PointF pt1, PointF pt2)
        {
            double value = -1;
            double powX = Math.Pow((double)(pt2.X - pt1.X), 2d);
            double powY = Math.Pow((double)(pt2.Y - pt1.Y), 2d);

            value = Math.Sqrt(powX + powY);

            return value;
        }


        /// <summary>
        /// Determines whether this order of points is unsuitable for CalcCircle, that is,
        /// whether one of the lines pt1-pt2 or pt2-pt3 is horizontal or vertical.
        /// Returns false when both lines are horizontal.
        /// </summary>
        /// <param name="pt1"></param>
        /// <param name="pt2"></param>
        /// <param name="pt3"></param>
        /// <returns></returns>
        private bool IsPerpendicular(PointF pt1, PointF pt2, PointF pt3)
        {
            //y2-y1
            double deltaPt1Y = pt2.Y - pt1.Y;

            //x2-x1
            double deltaPt1X = pt2.X - pt1.X;

            //y3-y2
            double deltaPt2Y = pt3.Y - pt2.Y;

            double deltaPt2X = pt3.X - pt2.X;

            double const_dbl = 0.0000001;

            // Both lines horizontal is let through on purpose. CalcCircle then finds equal slopes
            // and returns the empty rectangle, which ends the search.
            if (Math.Abs(deltaPt1Y) <= const_dbl && Math.Abs(deltaPt2Y) <= const_dbl)
            {
                return false;
            }

            // A horizontal pt1-pt2 gives m1 = 0, and CalcCircle divides by m1 for the center's Y.
            if (Math.Abs(deltaPt1Y) <= const_dbl)
            {
                return true;
            }

            if (Math.Abs(deltaPt2Y) <= const_dbl)
            {
                return true;
            }

            // A vertical line has zero X change, so its slope would be infinite.
            if (Math.Abs(deltaPt1X) <= const_dbl)
            {
                return true;
            }

            if (Math.Abs(deltaPt2X) <= const_dbl)
            {
                return true;
            }

            return false;
        }
    }
} 
