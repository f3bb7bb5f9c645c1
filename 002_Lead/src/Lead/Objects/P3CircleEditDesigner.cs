/*
 * Lets a user reshape a three-point circle annotation by dragging its handles. The designer
 * reports three control points, taken from the edit object's first, second and third points in
 * that order, and a dragged handle writes its new location back to the point with the same
 * position. The order of the returned array therefore fixes the meaning of each control point
 * index. Drawing is left to the base designer.
 */
using Leadtools;
using Leadtools.Annotations;
using Leadtools.ImageProcessing.Core;

namespace Lead.Objects
{
    public class P3CircleEditDesigner : AnnEditDesigner
    {
        public P3CircleEditDesigner()
        {
        }

        public override int ControlPointCount
        {
            get
            {
                // Must match the length of the array from GetControlPointsLocation, whose order
                // defines the indices 0 to 2 that MoveControlPoint handles.
                return 3;
            }
        }

        public override AnnPoint[] GetControlPointsLocation()
        {
            JaltatiaCustAnnP3CircleObject theObject = this.EditObject as JaltatiaCustAnnP3CircleObject;
            return (new AnnPoint[] { theObject.FirstPoint, theObject.SecondPoint, theObject.ThirdPoint });
        }

        protected override void MoveControlPoint(int controlPointIndex, AnnPoint pt)
        {
            JaltatiaCustAnnP3CircleObject theObject = this.EditObject as JaltatiaCustAnnP3CircleObject;
            // The dragged location is converted with the container's unit converter into
            // image pixels before it is stored. An index outside 0 to 2 changes nothing.
            switch (controlPointIndex)
            {
                case 0:
                    theObject.FirstPoint = pt.ConvertTo(this.Container.UnitConverter, AnnUnit.Pixel);
                    break;

                case 1:
                    theObject.SecondPoint = pt.ConvertTo(this.Container.UnitConverter, AnnUnit.Pixel);
                    break;

                case 2:
                    theObject.ThirdPoint = pt.ConvertTo(this.Container.UnitConverter, AnnUnit.Pixel);
                    break;
            }
        }

        protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            base.OnAfterDrawingObjects(sender, e);
        }
    }
}
