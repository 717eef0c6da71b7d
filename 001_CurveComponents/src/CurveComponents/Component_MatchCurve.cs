/*
 * A hidden Grasshopper component that takes the curve to adjust, the curve to match and an integer
 * continuity level, and declares a single curve output named Match. Its solve step reads all three
 * inputs, then checks the continuity level against the range 0 to 2. It reports an error when the
 * level is outside that range.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using GH_IO.Serialization;

namespace CurveComponents
{
  public class Component_MatchCurve : GH_Component
    {
    public Component_MatchCurve()
      : base("衔接曲线", "MatchCrv", "Match two curves.", "曲线", "Spline")
    {
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{282BF4EB-668A-4A2C-81AF-2432AC863DDD}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return null; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
        pManager.AddCurveParameter("曲线A", "A", "Curve to adjust.", GH_ParamAccess.item);
        pManager.AddCurveParameter("曲线B", "B", "Curve to match", GH_ParamAccess.item);
        // The default of 1 applies when nothing is connected. The description gives the meaning of
        // 0, 1 and 2.
        pManager.AddIntegerParameter("连续性", "C", "Continuity of match (0=position, 1=tangency, 2=curvature)", GH_ParamAccess.item, 1);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
        pManager.AddCurveParameter("Match", "M", "Matched curve", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
        Curve crv_adj = null;
        Curve crv_stc = null;
        int sub_family = -1;
        // If any input is missing, the solve stops here and no runtime message is added.
        if (!DA.GetData(0, ref crv_adj)) { return; }
        if (!DA.GetData(1, ref crv_stc)) { return; }
        if (!DA.GetData(2, ref sub_family)) { return; }

        // A negative level, for example -1, reports an error and ends the solve.
        if (sub_family < 0)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Continuity must be either 0, 1 or 2");
          sub_family = 0;
          return;
        }

        // A level above 2 also reports an error, but the solve goes on with the value clamped to
        // 2.
        if (sub_family > 2)
        {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Continuity must be either 0, 1 or 2");
            sub_family = 2;
        }
    }
    }
}
