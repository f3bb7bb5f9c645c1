using System.Windows.Forms;
using System.Drawing;
using Leadtools.Annotations;

namespace Lead.Objects
{
    /// <summary>
    /// Four-click angle: the first left click creates the object with all points at the click,
    /// the second fixes the end of the first line, the third starts the second line and the
    /// fourth ends it and ends drawing. In between, mouse moves drag the point not yet fixed.
    /// </summary>
    public class TwoLineDrawDesigner : AnnDrawDesigner
    {
        private int _clickCount;

        public TwoLineDrawDesigner()
        {
            _clickCount = 0;
        }

        public override bool MouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                AnnPoint p = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
                if (DrawObject == null)
                {
                    TwoLineObject obj = ObjectTemplate.Clone() as TwoLineObject;
                    obj.FirstLineFirstPoint = p;
                    obj.FirstLineSecondPoint = p;
                    obj.SecondLineFirstPoint = p;
                    obj.SecondLineSecondPoint = p;
                    StartWorking(obj);
                    _clickCount = 1;
                }
                else
                {
                    TwoLineObject obj = DrawObject as TwoLineObject;
                    if (_clickCount == 1)
                    {
                        obj.FirstLineSecondPoint = p;
                        _clickCount++;
                    }
                    else if (_clickCount == 2)
                    {
                        // the second line starts here; while it has no length no angle is shown
                        obj.SecondLineFirstPoint = p;
                        obj.SecondLineSecondPoint = p;
                        _clickCount++;
                    }
                    else if (_clickCount == 3)
                    {
                        obj.SecondLineSecondPoint = p;
                        EndWorking();
                    }
                }
            }
            else if (DrawObject != null)
            {
                // Any button other than left cancels the angle in progress.
                Cancel();
            }
            return true;
        }

        public override bool MouseMove(MouseEventArgs e)
        {
            if (DrawObject == null)
                return false;

            Rectangle r1 = DrawObject.InvalidRectangle;
            TwoLineObject obj = DrawObject as TwoLineObject;
            AnnPoint p = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
            if (_clickCount == 1)
                obj.FirstLineSecondPoint = p;
            else if (_clickCount == 3)
                obj.SecondLineSecondPoint = p;

            Working(Rectangle.Union(r1, DrawObject.InvalidRectangle));
            return true;
        }

        public override bool MouseUp(MouseEventArgs e)
        {
            return DrawObject == null;
        }
    }
}
