using System.Windows.Forms;
using Leadtools;
using Leadtools.Annotations;

namespace Lead.Objects
{
   public class TwoLineEditDesigner : AnnEditDesigner
   {
      // Define edit handle count as four control points
      public TwoLineEditDesigner() : base() { }
      /// <summary>
      /// Must match the length of the array from GetControlPointsLocation.
      /// </summary>
      public override int ControlPointCount { get { return 4; } }
      public override Leadtools.Annotations.AnnPoint[] GetControlPointsLocation()
      {
         // EditObject must be a TwoLineObject, or l is null.
         TwoLineObject l = EditObject as TwoLineObject;
         // Array order sets each handle's index, and MoveControlPoint maps the same indices back
         // to the same points, so reorder both together.
         return new AnnPoint[4] 
         { 
            l.FirstLineFirstPoint, 
            l.FirstLineSecondPoint, 
            l.SecondLineFirstPoint, 
            l.SecondLineSecondPoint 
         };
      }

      // Here is the main part moving coordinates
      // Last parameter is location control point
      protected override void MoveControlPoint(int controlPointIndex, AnnPoint pt)
      {
         TwoLineObject l = EditObject as TwoLineObject;
         switch (controlPointIndex)
         {
            // The dragged point is stored in image pixels, so it stays on the image when the DPI
            // changes. Indices outside 0 to 3 change nothing.
            case 0: l.FirstLineFirstPoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); break;
            case 1: l.FirstLineSecondPoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); break;
            case 2: l.SecondLineFirstPoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); break;
            case 3: l.SecondLineSecondPoint = pt.ConvertTo(Container.UnitConverter, AnnUnit.Pixel); break;
         }
      }

      protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
      {
         base.OnAfterDrawingObjects(sender, e);

         TwoLineObject l = EditObject as TwoLineObject;
      }
   }
}
