/*
 * Builds a point-and-line annotation from three left clicks. The first click clones the template
 * and puts all three points on the clicked spot. The second click fixes the line's other end, and
 * the third click places the separate point and ends drawing. _clickCount records the current
 * step, and MouseMove drags whichever point the next click will fix. Any other button cancels an
 * object that is still being drawn.
 */
using System.Windows.Forms;
using System.Drawing;
using Leadtools;
using Leadtools.ImageProcessing.Core;
using Leadtools.Annotations;

namespace Lead.Objects
{
    public class PointLineDrawDesigner : AnnDrawDesigner
    {
        /// <summary>
        /// Number of clicks made so far in the current drawing: 1 after the object is created and 2
        /// after the line's second end is set. MouseDown and MouseMove use it to pick which point
        /// to update.
        /// </summary>
        int _clickCount;

        public PointLineDrawDesigner()
        {
            _clickCount = 0;
        }

        protected override void OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            base.OnAfterDrawingObjects(sender, e);
        }

        public override bool MouseDown(MouseEventArgs e)
        {
            bool bRetVal = false;
            if (e.Button == MouseButtons.Left)
            {
                JaltatiaCustAnnPointLineObject pointLineObj;

                if (this.DrawObject == null)
                {
                    // First click, create the object
                    pointLineObj = this.ObjectTemplate.Clone() as JaltatiaCustAnnPointLineObject;
                    // All three points start at the click, in pixel units, so the object has no
                    // extent until the mouse moves.
                    AnnPoint pt = this.GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
                    pointLineObj.FirstLinePoint = pt;
                    pointLineObj.SecondLinePoint = pt;
                    pointLineObj.ThePoint = pt;
                    this.StartWorking(pointLineObj);
                    bRetVal = true;
                    _clickCount = _clickCount + 1;
                }
                else
                {
                    pointLineObj = this.DrawObject as JaltatiaCustAnnPointLineObject;
                    
                    AnnPoint pt = this.GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);
                    if (_clickCount == 1)
                    {
                        pointLineObj.SecondLinePoint = pt;
                        _clickCount = _clickCount + 1;
                    }
                    else if (_clickCount == 2)
                    {
                        pointLineObj.ThePoint = pt;
                        this.EndWorking();
                    }
                }
            }
            else
            {
                if (this.DrawObject != null)
                {
                    this.Cancel();
                    bRetVal = true;
                }
            }
            // This overwrites the earlier result, so MouseDown reports every button press as
            // handled.
            bRetVal = true;
            return bRetVal;
        }

        protected override bool StartWorking(AnnObject obj)
        {
            return base.StartWorking(obj);
        }

        public override bool MouseMove(MouseEventArgs e)
        {
            bool bRetVal = false;

            if (this.DrawObject != null)
            {
                // Get old working rectangle
                Rectangle rcWorkingOp = this.DrawObject.InvalidRectangle;

                // Set the point where the mouse is
                JaltatiaCustAnnPointLineObject pointLineObj = this.DrawObject as JaltatiaCustAnnPointLineObject;
                AnnPoint pt = this.GetLogicalAnnPoint(e.X, e.Y, AnnUnit.Pixel);

                // Only the point that the next click will fix follows the mouse, and points
                // already set stay where they are.
                if (_clickCount == 1)
                    pointLineObj.SecondLinePoint = pt;
                else if (_clickCount == 2)
                    pointLineObj.ThePoint = pt;

                // Invalidate the combined working rectangle
                Rectangle rcWorking = this.DrawObject.InvalidRectangle;
                // The union covers both where the object was and where it is now, so the old
                // drawing is repainted away.
                this.Working(Rectangle.Union(rcWorkingOp, rcWorking));
                bRetVal = true;
            }
            return bRetVal;
        }

        public override bool MouseUp(MouseEventArgs e)
        {
            bool bRetVal = false;
            // The release is handled only when nothing is being drawn. Points are fixed by clicks
            // in MouseDown, not on release.
            if (this.DrawObject == null) 
                bRetVal = true;
            return bRetVal;
        }

    }
}
