/*
 * Canvas attributes for TeklaPolylineParam: a double-click runs the base handling first, then
 * redraws the parameter's Tekla control objects from its cached geometry through
 * RecreateTeklaPolylines, and returns the base result.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using TeklaGeometry = Tekla.Structures.Geometry3d;
using TeklaModel = Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaPolylineParamAttributes : TeklaModelObjectParamAttributes
    {
        public TeklaPolylineParamAttributes(TeklaPolylineParam owner)
            : base(owner)
        {
        }

        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            TeklaPolylineParam owner = Owner as TeklaPolylineParam;
            var result = base.RespondToMouseDoubleClick(sender, e);

            owner.RecreateTeklaPolylines();
            return result;
        }
    }
}
