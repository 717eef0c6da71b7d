/*
 * Joins a list of curves within the document tolerance, optionally keeping each input's direction,
 * and outputs the results. Null items are dropped first. If none are left, only a remark is
 * raised; a single curve is passed straight through without calling the join.
 */
using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_JoinCurves : GH_Component
  {
    public Component_JoinCurves()
      : base("组合曲线", "Join", "组合尽可能多的曲线", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{8073A420-6BEC-49e3-9B18-367F6FD76AC3}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.JoinCurves_24x24; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要组合的曲线", GH_ParamAccess.list);
      pManager.AddBooleanParameter("保留", "P", "保留输入曲线的方向", GH_ParamAccess.item, false);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已组合曲线和单个曲线不能被组合", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      bool preserve = false;
      if (!DA.GetData(1, ref preserve)) { return; }

      List<GH_Curve> inCurves = new List<GH_Curve>();
      if (!DA.GetDataList(0, inCurves)) { return; }

      List<Curve> list = new List<Curve>();
      // Empty list items arrive as null wrappers; only the curves inside non-null wrappers are
      // collected.
      foreach (var curve in inCurves)
      {
        if (curve != null)
          list.Add(curve.Value);
      }

      switch (list.Count)
      {
        case 0:
          AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "用于组合操作的曲线不足");
          break;

        case 1:
          DA.SetDataList(0, list);
          break;

        default:
          // Curves that cannot be joined to any other come back in the result as separate items,
          // next to the joined chains, so the output can hold more than one curve.
          Curve[] res = Curve.JoinCurves(list, Grasshopper.Kernel.GH_Component.DocumentTolerance(), preserve);
          // When the join returns null a warning is added, and that null result is still handed to
          // SetDataList.
          if (res == null)
          { AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线组合失败。"); }
          DA.SetDataList(0, res);
          break;
      }
    }
  }
}
