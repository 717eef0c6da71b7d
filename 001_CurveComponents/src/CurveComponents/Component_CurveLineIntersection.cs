/*
 * Intersects one curve with a line that is first stretched across the curve's bounding box, and
 * outputs the hit points, their curve parameters and their count. A context-menu toggle stored
 * under the key "LimitFirst" switches between all results as lists and only the first result as
 * single items. The click handler flips that value, changes the access of the point and parameter
 * outputs to match, and re-solves. SolveInstance reads the flag into a cached field once per
 * solution, and ValuesChanged mirrors it in the component message.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;
using System.Windows.Forms;

namespace CurveComponents
{
  /// <summary>Finds intersection points of a curve and a line, optionally only the first one.</summary>
  public class Component_CurveLineIntersection : GH_Component
  {
    /// <summary>
    /// Copy of the "LimitFirst" setting taken at the first iteration, so every iteration of one
    /// solution follows the same mode.
    /// </summary>
    private bool _limitCache;

    #region Component_CurveLineIntersection class

    public Component_CurveLineIntersection()
      : base("曲线|直线", "CLX", "解算曲线和直线的交叉结果", "Intersect", "Mathematical")
    { }

    #endregion

    #region object model

    public override GH_Exposure Exposure => GH_Exposure.primary;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{0E3173B6-91C6-4845-A748-E45D4FDBC262}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Properties.Resources.CurveLineIntersection_24x24;

    #endregion

    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要相交的曲线", GH_ParamAccess.item);
      pManager.AddLineParameter("直线", "L", "与之相交的直线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数", "t", "曲线上的参数", GH_ParamAccess.list);
      pManager.AddIntegerParameter("总数", "N", "交叉结果数", GH_ParamAccess.item);
      ValuesChanged();
    }

    #endregion

    #region component interface

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Only iteration zero refreshes the cache; a toggle takes effect through the re-solve that
      // the menu handler requests.
      if (DA.Iteration == 0)
        _limitCache = GetValue("LimitFirst", false);

      Curve crv_first = null;
      Line ln = Line.Unset;

      if (!DA.GetData(0, ref crv_first))
        return;
      if (!DA.GetData(1, ref ln))
        return;

      if (!ln.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效射线");
        return;
      }

      var boundingBox = crv_first.GetBoundingBox(false);
      if (!boundingBox.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线边界方盒无法计算");
        return;
      }
      // Stretching the segment across the curve's box, with an added length of 1.0, lets a short
      // input line still hit the curve anywhere within its extent; a line that cannot be extended
      // is reported as an error.
      if (!ln.ExtendThroughBox(boundingBox, 1.0))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "射线无法被投射");
        return;
      }

      var tolerance = Grasshopper.Kernel.GH_Component.DocumentTolerance();

      // The last argument is the overlap tolerance, twice the document tolerance, e.g. 0.02 for a
      // tolerance of 0.01.
      var intersections = Intersection.CurveCurve(crv_first, new LineCurve(ln), tolerance, 2 * tolerance);

      if (_limitCache)//Only 1 result...
      {
        if (intersections.Count == 0)
        {
          DA.SetData(0, null);
          DA.SetData(1, null);
          DA.SetData(2, 0);
          return;
        }
        // In single mode only the first event's point and parameter are kept, and N is 1 however
        // many events were found.
        DA.SetData(0, intersections[0].PointA);
        DA.SetData(1, intersections[0].ParameterA);
        DA.SetData(2, 1);
      }
      else
      {
        var ptA = new List<Point3d>(intersections.Count);
        var parA = new List<double>(intersections.Count);
        var count = 0;
        for (int i = 0; i < intersections.Count; i++)
        {
          // Only the last event, and only when there are at least two, is compared with the first
          // one for the seam test.
          if (i > 0 && i == intersections.Count - 1 &&
            Component_CurvePlaneIntersection.AreParametersOnSeam(crv_first, intersections[0].ParameterA, intersections[i].ParameterA))
          { continue; }//Do not output last point, it's the seam closure point of the periodic

          ptA.Add(intersections[i].PointA);
          parA.Add(intersections[i].ParameterA);
          count++;
          // An overlap adds its end point and end parameter as a second result, so one crossing
          // plus one overlap gives N = 3.
          if (intersections[i].IsOverlap)
          {
            ptA.Add(intersections[i].PointA2);
            parA.Add(intersections[i].OverlapA.T1);
            count++;
          }
        }
        DA.SetDataList(0, ptA);
        DA.SetDataList(1, parA);
        DA.SetData(2, count);
      }
    }//SolveInstance

    #endregion

    protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
    {
      ToolStripMenuItem item = Menu_AppendItem(menu, "限制为第一个(&L)", new EventHandler(Menu_LimitFirstClicked), true, GetValue("LimitFirst", false));
      item.ToolTipText = "勾选后，只考虑第一个交点";
    }//AppendAdditionalComponentMenuItems
    private void Menu_LimitFirstClicked(Object sender, EventArgs e)
    {
      // The undo record is made before the value changes, so undo restores the previous mode.
      RecordUndoEvent("限第一个");
      if (GetValue("LimitFirst", false))
      {
        SetValue("LimitFirst", false);
        Params.Output[0].Access = GH_ParamAccess.list;
        Params.Output[1].Access = GH_ParamAccess.list;
      }
      else
      {
        SetValue("LimitFirst", true);
        Params.Output[0].Access = GH_ParamAccess.item;
        Params.Output[1].Access = GH_ParamAccess.item;
      }
      ExpireSolution(true);
    }
    protected override void ValuesChanged()
    {
      if (GetValue("LimitFirst", false))
      {
        Message = "限第一个";
      }
      else
      {
        Message = null;
      }
    }//ValuesChanged
  }
}//namespace CurveComponents
