using System.Linq;
using Leadtools.Annotations;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics;
using Leadtools;
using Leadtools.Codecs;

namespace Lead.Objects
{
    /// <summary>
    /// Designer that draws two 3-point circles
    /// </summary>
    public class TwoP3CircleDrawDesigner : AnnDrawDesigner
    {
        /// <summary>
        /// Number of points placed so far on the object being drawn, from 1 to 5. MouseDown and
        /// MouseMove both use it to choose which point to set.
        /// </summary>
        private int _clickCount;

        public TwoP3CircleDrawDesigner()
        {
            _clickCount = 0;
        }

        protected override void OnDraw(AnnDrawDesignerEventArgs e)
        {
            base.OnDraw(e);
        }

        protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            base.OnAfterDrawingObjects(sender, e);
        }

        /// <summary>
        /// Overrides base class as the two 3-point circles need to capture 6 clicks instead of mouse up.
        /// </summary>
        public override bool MouseDown(MouseEventArgs e)
        {
            bool value = false;

            if (e.Button == MouseButtons.Left)
            {
                if (DrawObject == null)
                {
                    // ObjectTemplate must be a JaltatiaCustAnnTwoP3CircleObject. Otherwise the cast
                    // gives null and the assignments below throw.
                    JaltatiaCustAnnTwoP3CircleObject newObj = ObjectTemplate.Clone() as JaltatiaCustAnnTwoP3CircleObject;
                    AnnPoint loc = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
                    // All six points start at the first click, so every point not yet clicked
                    // still holds a defined position while the object is drawn.
                    newObj.FirstPoint = loc;
                    newObj.SecondPoint = loc;
                    newObj.ThirdPoint = loc;
                    newObj.FourthPoint = loc;
                    newObj.FifthPoint = loc;
                    newObj.SixthPoint = loc;
                    StartWorking(newObj);
                    value = true;
                    _clickCount++;
                }
                else
                {
                    // DrawObject must be a JaltatiaCustAnnTwoP3CircleObject for the point assignments
                    // below.
                    JaltatiaCustAnnTwoP3CircleObject obj = DrawObject as JaltatiaCustAnnTwoP3CircleObject;

                    AnnPoint loc = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);

                    // Clicks two to six fill points two to six in order. The sixth click ends the
                    // drawing instead of counting on.
                    if (_clickCount == 1)
                    {
                        obj.SecondPoint = loc;
                        _clickCount++;
                    }
                    else if (_clickCount == 2)
                    {
                        obj.ThirdPoint = loc;
                        _clickCount++;
                    }
                    else if (_clickCount == 3)
                    {
                        obj.FourthPoint = loc;
                        _clickCount++;
                    }
                    else if (_clickCount == 4)
                    {
                        obj.FifthPoint = loc;
                        _clickCount++;
                    }
                    else if (_clickCount == 5)
                    {
                        obj.SixthPoint = loc;
                        EndWorking();
                    }

                    
                }
            }
            else if (DrawObject != null)
            {
                // Any other button while drawing drops the unfinished object.
                Cancel();
                value = true;
            }



            value = true;
            return value;
        }

        /// <summary>
        /// Starts working on the given object.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        protected override bool StartWorking(AnnObject obj)
        {
            return base.StartWorking(obj);
        }

        /// <summary>
        /// Overrides the mouse-move handler so the third point of each circle follows the mouse.
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public override bool MouseMove(MouseEventArgs e)
        {
            bool value = false;

            if (DrawObject != null)
            {
                // Bounds are taken before and after the point moves and then joined, so the area
                // the object leaves is repainted along with where it now is.
                Rectangle rc = DrawObject.InvalidRectangle;

                JaltatiaCustAnnTwoP3CircleObject obj = DrawObject as JaltatiaCustAnnTwoP3CircleObject;

                AnnPoint thirdPoint = GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
                
                // Only the third and sixth points follow the mouse, each while it is the next
                // point to place. The second, fourth and fifth points stay where they are until
                // clicked.
                if (_clickCount == 2)
                    obj.ThirdPoint = thirdPoint;

                if (_clickCount == 5)
                    obj.SixthPoint = thirdPoint;

                Rectangle rcNew = DrawObject.InvalidRectangle;
                Working(Rectangle.Union(rc, rcNew));

                value = true;
            }

            return value;
        }

        /// <summary>
        /// Overrides the mouse up method so user doesn't have to release the mouse button.
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public override bool MouseUp(MouseEventArgs e)
        {
            bool value = false;

            // base.MouseUp is never called, so releasing the button does not end the drawing; only
            // the sixth click does.
            if (DrawObject == null)
                value = true;

            return value;
        }

    }

    /// <summary>
    /// Point-Line Edit Designer
    /// </summary>
    public class PointLineEditDesigner : AnnEditDesigner
    {

        public PointLineEditDesigner()
        {
        }

        /// <summary>
        /// Gets the number of Control Points which in this case is 3
        /// </summary>
        public override int ControlPointCount
        {
            // Must equal the length of the array from GetControlPointsLocation and cover the
            // indices handled in MoveControlPoint.
            get { return 3; }
        }

        /// <summary>
        /// Obtain the three Control Points (the two line points and the point) to be 
        /// utilized as the Grip pads.
        /// Note that grip pads only actually draw for the selected object
        /// </summary>
        /// <returns></returns>
        public override AnnPoint[] GetControlPointsLocation()
        {
            JaltatiaCustAnnPointLineObject obj = EditObject as JaltatiaCustAnnPointLineObject;
            // The array order fixes each grip index: 0 is the first line point, 1 the second line
            // point, 2 the point. MoveControlPoint's cases rely on this order.
            return new AnnPoint[] { obj.FirstLinePoint, obj.SecondLinePoint, obj.ThePoint };
        }

        /// <summary>
        /// Utilize a Switch controlPointIndex to pick up on whichever physical
        /// point was grabbed on the Annotation Container's Grip template and move it
        ///  to the new point.
        /// </summary>
        /// <param name="controlPointIndex"></param>
        /// <param name="pt"></param>
        protected override void MoveControlPoint(int controlPointIndex, AnnPoint pt)
        {
            // EditObject must be a JaltatiaCustAnnPointLineObject, or the cast gives null and the
            // assignments throw.
            JaltatiaCustAnnPointLineObject obj = EditObject as JaltatiaCustAnnPointLineObject;

            // The grip position is converted through the container's unit converter into
            // image pixels before it is stored. Indices other than 0 to 2 change
            // nothing.
            switch (controlPointIndex)
            {
                case 0:
                    obj.FirstLinePoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); ;
                    break;

                case 1:
                    obj.SecondLinePoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); ;
                    break;

                case 2:
                    obj.ThePoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); ;
                    break;
            }/*end select*/
        } /*end  MoveControlPoint*/

        protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            base.OnAfterDrawingObjects(sender, e);
        }


    }
}
