/*
 * Annotation that measures how far a free point lies from a line segment. It keeps two segment
 * endpoints and the point, and on each paint it draws an embedded LEADTOOLS ruler from the point
 * to the nearest spot on the segment. The style setters (text color, pen, brush, font, container)
 * and Scale update both the ruler and the base, and every IAnnRulerObject property is stored only
 * in the ruler. The points and the ruler are written in GetObjectData and read back in the
 * serialization constructor under matching keys, so renaming a key on one side breaks loading.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using Leadtools;
using Leadtools.Annotations;




namespace Lead.Objects
{
	[Serializable()]
	public class JaltatiaCustAnnPointLineObject : AnnObject, IAnnRulerObject
	{
		/// <summary>
		/// Segment endpoints and the measured point are in logical coordinates, which DrawObject
		/// converts to pixels on each paint.
		/// </summary>
		[NonSerialized()]
		protected AnnPoint _firstLinePoint;
		[NonSerialized()]
		protected AnnPoint _secondLinePoint;
		[NonSerialized()]
		protected AnnPoint _thePoint;
		[NonSerialized()]
		protected AnnRulerObject _ruler;

		/// <summary>
		/// All three points start empty and equal, so no ruler is drawn until ThePoint moves.
		/// </summary>
		public JaltatiaCustAnnPointLineObject()
			: base(true, false, true)
		{
            _firstLinePoint = AnnPoint.Empty;
			_secondLinePoint = AnnPoint.Empty;
			_thePoint = AnnPoint.Empty;
			_ruler = new AnnRulerObject();
		}

		/// <param name="info"></param>
		/// <param name="context"></param>
		protected JaltatiaCustAnnPointLineObject(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
            // These keys must match the ones GetObjectData writes, because
            // SerializationInfo.GetValue throws SerializationException for a missing name.
            _firstLinePoint = (AnnPoint)info.GetValue("FirstLinePointName", typeof(AnnPoint));
			_secondLinePoint = (AnnPoint)info.GetValue("SecondLinePointName", typeof(AnnPoint));
			_thePoint = (AnnPoint)info.GetValue("ThePointName", typeof(AnnPoint));
			_ruler = (AnnRulerObject)info.GetValue("RulerName", typeof(AnnRulerObject));
		}

		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data goes first, then the three points and the ruler under the keys the
			// serialization constructor reads.
			base.GetObjectData(info, context);
            info.AddValue("FirstLinePointName", _firstLinePoint, typeof(AnnPoint));
			info.AddValue("SecondLinePointName", _secondLinePoint, typeof(AnnPoint));
			info.AddValue("ThePointName", _thePoint, typeof(AnnPoint));
			info.AddValue("RulerName", _ruler, typeof(AnnRulerObject));
		}

		public AnnRulerObject Ruler
		{
			get
			{	
				return _ruler;
			}
			set
			{
				_ruler = value;
			}
		}

		public AnnPoint FirstLinePoint
		{
			get
			{
				return _firstLinePoint;
			}
			set
			{
				_firstLinePoint = value;
			}
		}

		public AnnPoint SecondLinePoint
		{
			get
			{
				return _secondLinePoint;
			}
			set
			{
				_secondLinePoint = value;
			}
		}

		public AnnPoint ThePoint
		{
			get
			{
				return _thePoint;
			}
			set
			{
				_thePoint = value;
			}
		}


		/// <returns></returns>
		protected override AnnObject Create()
		{
			// Returns an instance of this subclass rather than a plain AnnObject.
			return new JaltatiaCustAnnPointLineObject();
		}

		/// <returns></returns>
		public override Object Clone()
		{
			// The copy gets its own ruler clone, so moving or restyling the copy leaves the
			// original's ruler unchanged.
			JaltatiaCustAnnPointLineObject c = base.Clone() as JaltatiaCustAnnPointLineObject;
            c.FirstLinePoint = FirstLinePoint;
            c.SecondLinePoint = SecondLinePoint;
            c.ThePoint = ThePoint;

			c.Ruler = new AnnRulerObject();
			c.Ruler = (AnnRulerObject)Ruler.Clone();
			return c;
		}

		/// <summary>
		/// Each style setter updates the ruler first and then the base, so the ruler's line and
		/// label match the object's color, pen, brush and font.
		/// </summary>
		public override Color TextColor
		{
			get { return base.TextColor; }
			set
			{
				_ruler.TextColor = value;
				base.TextColor = value;
			}
		}

		public override AnnPen Pen
		{
			get { return base.Pen; }
			set
			{
				_ruler.Pen = value;
				base.Pen = value;
			}
		}

		public override AnnBrush Brush
		{
			get { return base.Brush; }
			set
			{
				_ruler.Brush = value;
				base.Brush = value;
			}
		}

		public override AnnFont Font
		{
			get { return base.Font; }
			set
			{
				_ruler.Font = value;
				base.Font = value;
			}
		}

		/// <summary>
		/// Keeps the ruler in the same container as the object.
		/// </summary>
		public override AnnContainer Container
		{
			get { return base.Container; }
			set
			{
				_ruler.Container = value;
				base.Container = value;
			}
		}


		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="origin"></param>
		public override void Scale(float sx, float sy, AnnPoint origin)
		{
			_ruler.Scale(sx, sy, origin);
			base.Scale(sx, sy, origin);
		}

		/// <summary>
		/// The repaint area includes the ruler's area, so the ruler's label and ticks are redrawn
		/// together with the segment.
		/// </summary>
		public override Rectangle InvalidRectangle
		{
			get
			{
				return Rectangle.Union(base.InvalidRectangle, _ruler.InvalidRectangle);
			}
		}

        /// <summary>
        /// Projects thePoint onto the segment: a is the dot product of (P-A) and (B-A), c is the
        /// squared segment length, and d = a/c is the position along the segment. Example: A=(0,0),
        /// B=(10,0), P=(4,3) gives a=40, c=100, d=0.4 and the result (4,0). P=(15,2) gives d=1.5,
        /// which is clamped to B. When A equals B, c is 0, d is NaN and neither clamp applies.
        /// </summary>
        public AnnPoint NearestPointOnLine(AnnPoint firstLinePoint, AnnPoint secondLinePoint, AnnPoint thePoint)
        {
            double a = (thePoint.X - firstLinePoint.X) * (secondLinePoint.X - firstLinePoint.X) + (thePoint.Y - firstLinePoint.Y) * (secondLinePoint.Y - firstLinePoint.Y);


            AnnPoint b = new AnnPoint((secondLinePoint.X - firstLinePoint.X), (secondLinePoint.Y - firstLinePoint.Y));

            double c = b.X * b.X + b.Y * b.Y;

            double d = a / c;

            AnnPoint np = new AnnPoint();
            np.X = (float)((double)firstLinePoint.X + d * (double)(secondLinePoint.X - firstLinePoint.X));
            np.Y = (float)((double)firstLinePoint.Y + d * (double)(secondLinePoint.Y - firstLinePoint.Y));

            // In case np lies before the first point of the line (d < 0) or past the second (d > 1),
            // we need to adjust np to be on the line, to keep the ruler active on the line
            if (d < 0) np = firstLinePoint;
            else if (d > 1) np = secondLinePoint;

            np.Unit = AnnUnit.Pixel;

            return (np);
        }

		/// <param name="graphics"></param>
		protected override void DrawObject(Graphics graphics)
		{
			// Only pts[0] and pts[2] are read here, to decide whether a ruler is drawn.
			PointF[] pts = new PointF[]
			{FirstLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
             SecondLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
             ThePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
			};

			// The base draws first, so the ruler is painted over it.
			base.DrawObject(graphics);

			// The ruler is skipped while ThePoint coincides with FirstLinePoint in pixels, as it
			// does right after creation.
			if (pts[0] != pts[2])
			{
                // The ruler is given transformed (physical) points. Its start is ThePoint mapped
                // through the transformer. Its end is the nearest segment point, computed from
                // pixel-converted logical points and then mapped the same way.
                AnnTransformer tr = new AnnTransformer(UnitConverter, Transform);
                AnnPoint p1 = tr.PointToPhysical(ThePoint);
                p1.ConvertTo(UnitConverter, AnnUnit.Pixel);
                _ruler.StartPoint = p1;

                AnnPoint p4 = FirstLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel);
				AnnPoint p5 = SecondLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel);

				AnnPoint theNearestPointOnLine = NearestPointOnLine(
                    p4, p5, ThePoint.ConvertTo(UnitConverter, AnnUnit.Pixel));

                theNearestPointOnLine.Unit = AnnUnit.Pixel;

                _ruler.EndPoint = tr.PointToPhysical(theNearestPointOnLine);
                // Pen, font and unit are pushed into the ruler again on every paint.
                _ruler.Pen = Pen;
				_ruler.Font = Font;

                _ruler.MeasurementUnit = this.MeasurementUnit;
                // For microns, the label comes from LeadManager.Manager.getMicron_workaround() and
                // replaces the ruler's own abbreviation.
                if (_ruler.MeasurementUnit == AnnUnit.Micron)
                {
                    _ruler.UnitAbbreviation = LeadManager.Manager.getMicron_workaround();
                }
                _ruler.Draw(graphics);
			}
		}

		/// <param name="mode"></param>
		/// <returns></returns>
		public override GraphicsPath GetGraphicsPath(AnnGetGraphicsPathMode mode)
		{
			// The path holds only the segment from FirstLinePoint to SecondLinePoint. ThePoint and
			// the ruler are not part of it, and pts[2] is never used.
			GraphicsPath graphicsPath = new GraphicsPath();
			PointF[] pts = new PointF[]
			{FirstLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
             SecondLinePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF(),
             ThePoint.ConvertTo(UnitConverter, AnnUnit.Pixel).ToPointF()
			};



			// This line is added for the sake to let line should be highlighted when it is selected.
			graphicsPath.AddLine(pts[0], pts[1]);


			return graphicsPath;
		}

		// IAnnRulerObject implementation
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
		/// The unit lives only in the ruler, and DrawObject checks it for Micron before drawing.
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

		/// <summary>
		/// Always true, because the object's font is handed on to the ruler to draw its label.
		/// </summary>
		public override bool SupportsFont
		{
			get
			{
				return true;
			}
		}

	}
}
