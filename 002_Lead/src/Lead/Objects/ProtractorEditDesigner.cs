/*
 * After the base designer draws, the edited protractor's angular unit, unit abbreviation and angle
 * precision are reset from the shared LeadManager settings, so it follows the current global
 * choices.
 */
using Leadtools;
using Leadtools.Annotations;
using Leadtools.ImageProcessing.Core;

namespace Lead.Objects
{
    public class ProtractorEditDesigner : AnnProtractorEditDesigner
    {
        protected   override void   OnAfterDrawingObjects(object sender, AnnPaintEventArgs e)
        {
            base.OnAfterDrawingObjects(sender, e);

            LeadManager  _theLeadManager = LeadManager.Manager;
            AnnProtractorObject   obj = EditObject as AnnProtractorObject;
            obj.AngularUnit = _theLeadManager.AngularUnit;
            obj.AngularUnitAbbreviation = _theLeadManager.GetAngularUnit();
            obj.AnglePrecision = _theLeadManager.DefaultDecimals;
        }
    }
}
