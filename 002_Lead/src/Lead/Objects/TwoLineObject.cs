/*
 * Implements a LEADTOOLS annotation made of two line segments, each defined by two points, that
 * draws the angle between them as a text label. GetGraphicsPath builds the lines, DrawObject adds
 * the angle label and records where it went, and InvalidRectangle widens the repaint area to cover
 * that label. The points and the angle format are written by GetObjectData and read back by the
 * serialization constructor under matching keys. Clone copies the points and every angle setting
 * onto the instance produced by the base class.
 */
#pragma warning disable 1591

// The TwoLineObject class.

using System;
using System.Runtime.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using Leadtools.Annotations;

namespace Lead.Objects
{
   [Serializable]
   public class TwoLineObject : AnnObject, IAnnProtractorObject
   {
      [NonSerialized]
      protected AnnPoint _firstLineFirstPoint;

      [NonSerialized]
      protected AnnPoint _firstLineSecondPoint;

      [NonSerialized]
      protected AnnPoint _secondLineFirstPoint;

      [NonSerialized]
      protected AnnPoint _secondLineSecondPoint;

      /// <summary>
      /// Label bounds from the most recent DrawObject call. It starts empty and is only updated
      /// while the label is drawn.
      /// </summary>
      RectangleF _textInvalidRec = new RectangleF();

      bool _acute = false;
      int _anglePrecision = 0;
      AnnAngularUnit _angularUnit = AnnAngularUnit.Degree;
      /// <summary>
      /// Appended after a space to the formatted angle, so 90 degrees shows as "90 º".
      /// </summary>
      string _angularUnitAbbreviation = "º";
      AnnLength _arcRadius = new AnnLength();
      bool _protractorImplemented = false;
      bool _showAngle = false;

      public TwoLineObject()
         : base(true, false, true)
      {
         _firstLineFirstPoint = AnnPoint.Empty;
         _firstLineSecondPoint = AnnPoint.Empty;
         _secondLineFirstPoint = AnnPoint.Empty;
         _secondLineSecondPoint = AnnPoint.Empty;
      }

      /// <summary>
      /// Reads the same seven keys that GetObjectData writes. A key renamed on only one side stops
      /// saved annotations from loading. Acute, ArcRadius and ShowAngle are not among these keys,
      /// so they keep their field initial values.
      /// </summary>
      protected TwoLineObject(SerializationInfo info, StreamingContext context)
         : base(info, context)
      {
         _firstLineFirstPoint = (AnnPoint)info.GetValue("FirstLineFirstPointName", typeof(AnnPoint));
         _firstLineSecondPoint = (AnnPoint)info.GetValue("FirstLineSecondPointName", typeof(AnnPoint));
         _secondLineFirstPoint = (AnnPoint)info.GetValue("SecondLineFirstPointName", typeof(AnnPoint));
         _secondLineSecondPoint = (AnnPoint)info.GetValue("SecondLineSecondPointName", typeof(AnnPoint));
         _anglePrecision = info.GetInt32("AnglePrecisionName");
         _angularUnit = (AnnAngularUnit)info.GetValue("AngularUnitName", typeof(AnnAngularUnit));
         _angularUnitAbbreviation = info.GetString("AngularUnitAbbreviationName");
      }

      /// <summary>
      /// Writes the base state first and then this class's values. The four points are marked
      /// NonSerialized, so they are stored here by hand.
      /// </summary>
      public override void GetObjectData(SerializationInfo info, StreamingContext context)
      {
         base.GetObjectData(info, context);

         info.AddValue("FirstLineFirstPointName", _firstLineFirstPoint, typeof(AnnPoint));
         info.AddValue("FirstLineSecondPointName", _firstLineSecondPoint, typeof(AnnPoint));
         info.AddValue("SecondLineFirstPointName", _secondLineFirstPoint, typeof(AnnPoint));
         info.AddValue("SecondLineSecondPointName", _secondLineSecondPoint, typeof(AnnPoint));
         info.AddValue("AnglePrecisionName", _anglePrecision);
         info.AddValue("AngularUnitName", _angularUnit, typeof(AnnAngularUnit));
         info.AddValue("AngularUnitAbbreviationName", _angularUnitAbbreviation);
      }

      public AnnPoint FirstLineFirstPoint
      {
         get
         {
            return _firstLineFirstPoint;
         }
         set
         {
            _firstLineFirstPoint = value;
         }
      }

      public AnnPoint FirstLineSecondPoint
      {
         get
         {
            return _firstLineSecondPoint;
         }
         set
         {
            _firstLineSecondPoint = value;
         }
      }

      public AnnPoint SecondLineFirstPoint
      {
         get
         {
            return _secondLineFirstPoint;
         }
         set
         {
            _secondLineFirstPoint = value;
         }
      }

      public AnnPoint SecondLineSecondPoint
      {
         get
         {
            return _secondLineSecondPoint;
         }
         set
         {
            _secondLineSecondPoint = value;
         }
      }

      /// <summary>
      /// Supplies a new instance with all four points empty.
      /// </summary>
      protected override AnnObject Create()
      {
         return new TwoLineObject();
      }

      public override object Clone()
      {
         TwoLineObject twoLineObject = base.Clone() as TwoLineObject;
         // The four points and the angle settings are set on the clone here, after base.Clone
         // returns.
         twoLineObject.FirstLineFirstPoint = FirstLineFirstPoint;
         twoLineObject.FirstLineSecondPoint = FirstLineSecondPoint;
         twoLineObject.SecondLineFirstPoint = SecondLineFirstPoint;
         twoLineObject.SecondLineSecondPoint = SecondLineSecondPoint;
         twoLineObject.Acute = Acute;
         twoLineObject.AnglePrecision = AnglePrecision;
         twoLineObject.AngularUnit = AngularUnit;
         twoLineObject.AngularUnitAbbreviation = AngularUnitAbbreviation;
         twoLineObject.ArcRadius = ArcRadius;
         twoLineObject.ShowAngle = ShowAngle;
         return twoLineObject;
      }

      /// <summary>
      /// Computes the angle between the direction vectors from each line's first point to its
      /// second point, as acos of their dot product over the product of their lengths. For example,
      /// (0,0)-(10,0) and (0,0)-(0,10) give a dot product of 0, so acos(0) = π/2, which becomes 90
      /// when AngularUnit is Degree. The result lies between 0 and 180 degrees. Swapping one line's
      /// points gives the supplement, so 60 becomes 120. If either line has zero length, the
      /// quotient is 0/0 and the result is NaN.
      /// </summary>
      public double GetAngleOf2Lines(PointF firstLineFirstPoint, PointF firstLineSecondPoint, PointF secondLineFirstPoint, PointF secondLineSecondPoint)
      {
         double angle = 0;
         PointF FirstVector = new PointF(); PointF SecondVector = new PointF();
         FirstVector.X = firstLineSecondPoint.X - firstLineFirstPoint.X;
         FirstVector.Y = firstLineSecondPoint.Y - firstLineFirstPoint.Y;
         SecondVector.X = secondLineSecondPoint.X - secondLineFirstPoint.X;
         SecondVector.Y = secondLineSecondPoint.Y - secondLineFirstPoint.Y;

         double Innerquotient = (FirstVector.X * SecondVector.X + FirstVector.Y * SecondVector.Y) / (Math.Sqrt(FirstVector.X * FirstVector.X + FirstVector.Y * FirstVector.Y) * Math.Sqrt(SecondVector.X * SecondVector.X + SecondVector.Y * SecondVector.Y));
         angle = Math.Acos(Innerquotient);
         // Any unit other than Degree leaves the result in radians.
         if (AngularUnit == AnnAngularUnit.Degree) angle *= (180 / Math.PI);

         return angle;
      }

      /// <summary>
      /// Applies the same formula as GetAngleOf2Lines to the stored points in their own units
      /// rather than in pixels, then narrows the result to float.
      /// </summary>
      public float ProtractorAngle
      {
         get
         {
            double angle = 0;
            PointF firstLineFirstPoint = new PointF(this.FirstLineFirstPoint.X, this.FirstLineFirstPoint.Y);
            PointF firstLineSecondPoint = new PointF(this.FirstLineSecondPoint.X, this.FirstLineSecondPoint.Y);
            PointF secondLineFirstPoint = new PointF(this.SecondLineFirstPoint.X, this.SecondLineFirstPoint.Y);
            PointF secondLineSecondPoint = new PointF(this.SecondLineSecondPoint.X, this.SecondLineSecondPoint.Y);

            PointF FirstVector = new PointF(); PointF SecondVector = new PointF();
            FirstVector.X = firstLineSecondPoint.X - firstLineFirstPoint.X;
            FirstVector.Y = firstLineSecondPoint.Y - firstLineFirstPoint.Y;
            SecondVector.X = secondLineSecondPoint.X - secondLineFirstPoint.X;
            SecondVector.Y = secondLineSecondPoint.Y - secondLineFirstPoint.Y;

            double Innerquotient = (FirstVector.X * SecondVector.X + FirstVector.Y * SecondVector.Y) / (Math.Sqrt(FirstVector.X * FirstVector.X + FirstVector.Y * FirstVector.Y) * Math.Sqrt(SecondVector.X * SecondVector.X + SecondVector.Y * SecondVector.Y));
            angle = Math.Acos(Innerquotient);
            if (AngularUnit == AnnAngularUnit.Degree)
            {
               angle *= (180 / Math.PI);
            }
            return (float)angle;
         }
      }

      /// <summary>
      /// The text label can extend past the lines' own bounds, so its last drawn rectangle is
      /// rounded and merged into the repaint area.
      /// </summary>
      public override Rectangle InvalidRectangle
      {
         get
         {
            return Rectangle.Union(base.InvalidRectangle, Rectangle.Round(_textInvalidRec));
         }
      }

      protected override void DrawObject(Graphics graphics)
      {
         base.DrawObject(graphics);
         // When BeginDraw yields null, nothing is drawn, but EndDraw is still called with that
         // state.
         GraphicsState state = BeginDraw(graphics);
         if (state != null)
         {
            // Converts the points to pixels, so the angle and the label position are computed in
            // device space.
            PointF[] points = new PointF[] { this.FirstLineFirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.FirstLineSecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.SecondLineFirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.SecondLineSecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()};
            // The label is drawn only when the second line has two distinct points. This matches
            // GetGraphicsPath, which omits the second line in the same case.
            if (points[2] != points[3])
            {
               // The anchor is the midpoint of the two line midpoints, truncated to integers. For
               // example, lines (0,0)-(10,0) and (0,0)-(0,10) have midpoints (5,0) and (0,5),
               // which gives an anchor of (2,2).
               int X1 = (int)((points[1].X + points[0].X) / 2);
               int X2 = (int)((points[3].X + points[2].X) / 2);
               int X3 = (X2 + X1) / 2;
               int Y1 = (int)((points[1].Y + points[0].Y) / 2);
               int Y2 = (int)((points[3].Y + points[2].Y) / 2);
               int Y3 = (Y2 + Y1) / 2;

               // The anchor becomes the rectangle's top-left corner. The text is then centred
               // inside a rectangle of its measured size.
               _textInvalidRec.X = X3; _textInvalidRec.Y = Y3;

               using (StringFormat stringFormat = StringFormat.GenericDefault.Clone() as StringFormat)
               {
                  stringFormat.Alignment = StringAlignment.Center;
                  stringFormat.LineAlignment = StringAlignment.Center;

                  using (Font font = this.Font.Create(graphics, UnitConverter))
                  {
                     double angle = 0;
                     angle = GetAngleOf2Lines(points[0], points[1], points[2], points[3]);

                     // Builds a custom numeric format with one optional digit per unit of
                     // precision. A precision of 2 gives "{0:0.##}", which shows 45.678 as "45.68"
                     // and 45.5 as "45.5". A precision of 0 gives "{0:0.}", which shows whole
                     // numbers only.
                     string Format = "{0:0.";
                     for (int i = 0; i != _anglePrecision; i++)
                     {
                        Format += "#";
                     }
                     Format += "}";
                     string text = String.Format(Format, angle);

                     text += " " + _angularUnitAbbreviation;

                     // The measured size is stored so that InvalidRectangle covers exactly the
                     // drawn text.
                     _textInvalidRec.Width = graphics.MeasureString(text, font).Width;
                     _textInvalidRec.Height = graphics.MeasureString(text, font).Height;

                     // The label uses the pen colour rather than TextColor.
                     using (Brush brush = new SolidBrush(this.Pen.Color))
                     {
                        graphics.DrawString(text, font, brush, _textInvalidRec, stringFormat);
                     }
                  }
               }
            }
         }

         EndDraw(graphics, state);
      }

      /// <summary>
      /// The mode argument is not used. The path is always the first line, plus the second line
      /// when its points differ.
      /// </summary>
      public override GraphicsPath GetGraphicsPath(AnnGetGraphicsPathMode mode)
      {
         GraphicsPath path = new GraphicsPath();

         PointF[] points = new PointF[] { this.FirstLineFirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.FirstLineSecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.SecondLineFirstPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
                                        this.SecondLineSecondPoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()};
         path.AddLine(points[0], points[1]);

         if (points[2] != points[3])
         {
            // Starting a new figure keeps the second line from being joined to the end of the
            // first.
            path.StartFigure();
            path.AddLine(points[2], points[3]);
         }

         return path;
      }

      /// <summary>
      /// Each of these four overrides passes straight through to the base class.
      /// </summary>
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
      /// Used by DrawObject to create the label font, which is why SupportsFont returns true.
      /// </summary>
      public override AnnFont Font
      {
         get
         {
            return base.Font;
         }
         set
         {
            base.Font = value;
         }
      }

      public bool Acute
      {
         get
         {
            return _acute;
         }
         set
         {
            _acute = value;
         }
      }

      /// <summary>
      /// Number of optional decimal digits in the label. DrawObject loops until its counter equals
      /// this value.
      /// </summary>
      public int AnglePrecision
      {
         get
         {
            return _anglePrecision;
         }
         set
         {
            _anglePrecision = value;
         }
      }

      public AnnAngularUnit AngularUnit
      {
         get
         {
            return _angularUnit;
         }
         set
         {
            _angularUnit = value;
         }
      }

      public string AngularUnitAbbreviation
      {
         get
         {
            return _angularUnitAbbreviation;
         }
         set
         {
            _angularUnitAbbreviation = value;
         }
      }

      public AnnLength ArcRadius
      {
         get
         {
            return _arcRadius;
         }
         set
         {
            _arcRadius = value;
         }
      }

      /// <summary>
      /// Has no setter, and nothing in this class assigns the field, so it stays false.
      /// </summary>
      public bool ProtractorImplemented
      {
         get
         {
            return _protractorImplemented;
         }
      }

      public bool ShowAngle
      {
         get
         {
            return _showAngle;
         }
         set
         {
            _showAngle = value;
         }
      }

      public override bool SupportsFont
      {
         get
         {
            return true;
         }
      }
   }
}
#pragma warning restore 1591
