/*
 * Outputs the point halfway along a curve by arc length, not by parameter.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
    public class Component_CurveMidPoint : GH_Component
    {
      public Component_CurveMidPoint() : base("曲线中间", "MidPt", "获取曲线的中点", "曲线", "Analysis")
      {

      }

      public override GH_Exposure Exposure
      {
        get { return GH_Exposure.primary; }
      }

      public override Guid ComponentGuid
      {
        get { return new Guid("{CCC7B468-E743-4049-891F-299432545898}"); }
      }

      protected override Bitmap Icon
      {
        get { return CurveComponents.Properties.Resources.MidPoint_24x24; }
      }

      protected override void RegisterInputParams(GH_InputParamManager pManager)
      {
        pManager.AddCurveParameter("曲线", "C", "关于中点的曲线", GH_ParamAccess.item); 
      }

      protected override void RegisterOutputParams(GH_OutputParamManager pManager)
      {
        pManager.AddPointParameter("中点", "M", "此曲线中间上的点", GH_ParamAccess.item);
      }

      protected override void SolveInstance(IGH_DataAccess access)
      {
        Curve curve = null;

        if (!access.GetData(0, ref curve))
          return;

        // A null curve leaves the output empty.
        if (curve == null)
          return;

        // Because the split is by length, on an unevenly parameterised curve this point can differ
        // from the point at the middle of the domain.
        var point = curve.PointAtNormalizedLength(0.5);
        access.SetData(0, point);
      }
    }
}
