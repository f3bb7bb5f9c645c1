/*
 * Builds a JaltatiaCustAnnP3CircleObject from three left clicks. The first click clones the
 * template and sets all three points there, the second click fixes the second point, and the third
 * click fixes the third point and ends drawing. _clickCount, shared by MouseDown and MouseMove,
 * decides which point follows the mouse. Any other button cancels an object that is in progress.
 */
using System.Windows.Forms;
using System.Drawing;
using Leadtools.Annotations;

namespace Lead.Objects
{
	public class P3CircleDrawDesigner : AnnDrawDesigner
	{
		public P3CircleDrawDesigner()
			: base()
		{
			// Holds 1 after the first point and 2 after the second.
			_clickCount = 0;
		}

		protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
		{
			base.OnAfterDrawingObjects(sender, e);
		}

		public override bool MouseDown(MouseEventArgs e)
		{
			bool b = false;
			if (e.Button == MouseButtons.Left)
			{
				if (DrawObject == null)
				{
                    // The template must be a JaltatiaCustAnnP3CircleObject; otherwise the cast
                    // gives null.
                    JaltatiaCustAnnP3CircleObject obj = ObjectTemplate.Clone() as JaltatiaCustAnnP3CircleObject;
					AnnPoint p = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
					obj.FirstPoint = p;
					obj.SecondPoint = p;
					obj.ThirdPoint = p;
					StartWorking(obj);
					b = true;
					_clickCount++;
				}
				else
				{
                    JaltatiaCustAnnP3CircleObject obj = DrawObject as JaltatiaCustAnnP3CircleObject;
					AnnPoint p = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
					if (_clickCount == 1)
					{
						obj.SecondPoint = p;
						_clickCount++;
					}
					else if (_clickCount == 2)
					{
						obj.ThirdPoint = p;
						EndWorking();
					}
				}
			}
			else
			{
				if (DrawObject != null)
				{
					Cancel();
					b = true;
				}
			}
			// Every MouseDown is reported as handled, whichever branch ran.
			b = true;
			return b;
		}

		protected override bool StartWorking(AnnObject obj)
		{
			return base.StartWorking(obj);
		}

		public override bool MouseMove(MouseEventArgs e)
		{
			bool b = false;
			if (DrawObject != null)
			{
				// The bounds are taken before and after the point moves, and their union is
				// repainted so the old outline is erased and the new one drawn.
				Rectangle r1 = DrawObject.InvalidRectangle;

                JaltatiaCustAnnP3CircleObject obj = DrawObject as JaltatiaCustAnnP3CircleObject;
				AnnPoint p = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
				if (_clickCount == 1)
					obj.SecondPoint = p;
				else if (_clickCount == 2)
					obj.ThirdPoint = p;

				Rectangle r2 = DrawObject.InvalidRectangle;

				Working(Rectangle.Union(r1, r2));
				b = true;
			}
			return b;
		}
        public override bool MouseUp(MouseEventArgs e)
		{
			bool b = false;
			
			// Handled only while nothing is being drawn, because points are placed on press, not
			// on release.
			if (DrawObject == null )
				b = true;
			return b;
		}

		private int _clickCount;
	}
}
