/*
 * Hidden point component that feeds Tekla points into the point-creation base class as
 * control-point input. GetSolverInput reads the point list, flags empty input and hands the points
 * to the base overload tagged PointType.ControlPoint.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Geometry3d;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Components
{
    public class GetPointComponent : CreatePointBaseComponent
    {
        public GetPointComponent()
            : base(ParamInfos.GetPointComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Uses the older Tekla point parameter type. It is registered before the base class's
            // inputs.
            pManager.AddParameter(new TeklaPointParamOLD(ParamInfos.TeklaPoint, GH_ParamAccess.item));

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solver = new SolverInputs(false, false);

            var teklaPoints = new List<GH_Goo<Point>>();

            // A failed read and an empty list are treated the same way: both set EmptyInputs.
            if (!DA.GetDataList(ParamInfos.TeklaPoint.Name, teklaPoints) || !teklaPoints.Any())
            {
                solver.EmptyInputs = true;
            }

            // The points are still added after EmptyInputs is set, so the flag and the (possibly
            // empty) point input reach the base class together.
            var pointInput = GetSolverInput(DA, teklaPoints, PointType.ControlPoint);
            solver.Add(pointInput);

            return solver;
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;

        protected override Bitmap Icon => Resources.IconOld;
    }
}
