/*
 * Builds one blend curve from the end of curve A to the start of curve B, using a bulge factor at
 * each end and a continuity level read as an integer. The integer is clamped to the range 0 to 2
 * with a warning, mapped onto BlendContinuity and passed to Curve.CreateBlendCurve. When that call
 * returns null, a tangency or curvature blend falls back to a straight line between the two
 * endpoints. A failed position blend is reported as an error and no curve is produced.
 */
using System;

using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

namespace CurveComponents
{
    public class Component_BlendCurve : GH_Component
    {
        public Component_BlendCurve()
          : base("混接曲线", "BlendC",
              "于两曲线间创建混接曲线。",
              "曲线", "Spline")
        { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线A", "A", "要混接的第一条曲线", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线B", "B", "要混接的第二条曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("凸出A", "Fa", "A处的凸出系数", GH_ParamAccess.item, 1.0);
            pManager.AddNumberParameter("凸出B", "Fb", "B处的凸出系数", GH_ParamAccess.item, 1.0);
            pManager.AddIntegerParameter("连续性", "C", "混接的连续性(0=位置,1=相切, 2=曲率)", GH_ParamAccess.item, 2);

            // Index 4 is the continuity input registered just above; the cast gives null if it is
            // not a Param_Integer, and the labels are then not added.
            var cont = pManager[4] as Param_Integer;
            if (cont != null)
            {
                cont.AddNamedValue("位置", 0);
                cont.AddNamedValue("相切", 1);
                cont.AddNamedValue("曲率", 2);
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("混接", "B", "将A终点连接到B起点的混接曲线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess da)
        {
            Curve A = null;
            Curve B = null;
            double factorA = 1.0;
            double factorB = 1.0;
            int cont = (int)BlendContinuity.Curvature;

            if (!da.GetData(0, ref A)) return;
            if (!da.GetData(1, ref B)) return;
            if (!da.GetData(2, ref factorA)) return;
            if (!da.GetData(3, ref factorB)) return;
            if (!da.GetData(4, ref cont)) return;

            // Out-of-range values are clamped rather than rejected, each with a warning: for
            // example 5 becomes curvature and -1 becomes position.
            if (cont < (int)BlendContinuity.Position)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为位置");
                cont = (int)BlendContinuity.Position;
            }
            else if (cont > (int)BlendContinuity.Curvature)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为曲率");
                cont = (int)BlendContinuity.Curvature;
            }


            // After clamping, any value that is neither tangency nor curvature leaves bc at
            // position.
            BlendContinuity bc = BlendContinuity.Position;
            if (cont == (int) BlendContinuity.Tangency)  bc = BlendContinuity.Tangency;
            if (cont == (int) BlendContinuity.Curvature) bc = BlendContinuity.Curvature;

            var blend = Curve.CreateBlendCurve(A, B, bc, factorA, factorB);
            if (blend == null)
            {
                if (bc == BlendContinuity.Position)
                {
                    // Endpoints closer than 1e-12 get their own message. Otherwise the generic
                    // error below is added and blend stays null, so null is written to the output.
                    if (A.PointAtEnd.DistanceTo(B.PointAtStart) < 1e-12)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "位置连续性由于端点重合而不能解算");
                        da.SetData(0, null);
                        return;
                    }

                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "混接曲线由于未知原因而无法解算");
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "混接曲线由于未知原因而无法解算");
                    // The line ignores the requested continuity, and it is output even though an
                    // error message is shown.
                    blend = new LineCurve(A.PointAtEnd, B.PointAtStart);
                }
            }

            da.SetData(0, blend);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary; }
        }

        public override Guid ComponentGuid
        {
            // The component is identified in saved documents by this GUID, so it has to stay
            // constant.
            get { return new Guid("{5909DBCB-4950-4ce4-9433-7CF9E62EE011}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.BlendCurve_24x24; }
        }
    }
}
