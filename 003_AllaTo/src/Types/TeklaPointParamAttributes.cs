/*
 * Point-parameter attributes: a double-click makes the owning TeklaPointParam recreate its Tekla
 * points. It then runs the base double-click, which refreshes the model objects and reports the
 * event as handled.
 */
using AllaTo.Tools;
using Tekla.Structures.Model;
using Tekla.Structures.Geometry3d;
using Grasshopper.Kernel;
using Grasshopper.GUI.Canvas;
using GH_IO.Serialization;

namespace AllaTo.Types
{
    public class TeklaPointParamAttributes: TeklaModelObjectParamAttributes
    {
        public TeklaPointParamAttributes(TeklaPointParam owner) : base(owner)
        { }

        public override Grasshopper.GUI.Canvas.GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, Grasshopper.GUI.GH_CanvasMouseEvent e)
        {
            (Owner as TeklaPointParam).RecreateTeklaPoints();
            return base.RespondToMouseDoubleClick(sender, e);
        }
    }
}
