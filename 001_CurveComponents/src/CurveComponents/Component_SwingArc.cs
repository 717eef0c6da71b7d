using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;


namespace CurveComponents
{
  public class Component_SwingArc : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_SwingArc class.
    /// </summary>
    public Component_SwingArc()
      : base("Swing Arc", "Swing", "Create a polycurve consisting of arcs defined by center points.", "曲线", "Spline")
    { }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("Centers", "C", "Center points for swing arc segments", GH_ParamAccess.list);
      pManager.AddPlaneParameter("平面", "P", "Optional plane for swing arc solution. If omitted, the best fit plane is used.", GH_ParamAccess.item);
      pManager.AddNumberParameter("半径", "R", "Radius for first swing segment", GH_ParamAccess.item);

      // Only the plane is optional; the centres and the radius must be supplied.
      pManager[1].Optional = true;
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线A", "A", "First resulting swing arc curve", GH_ParamAccess.item);
      pManager.AddCurveParameter("曲线B", "B", "Second resulting swing arc curve", GH_ParamAccess.item);
      pManager.AddCircleParameter("Circles", "C", "Tangent circles that define the swing curves", GH_ParamAccess.list);

      pManager.HideParameter(2);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      List<GH_Point> pts = new List<GH_Point>();
      if (!DA.GetDataList(0, pts)) return;

      List<Sphere> tSpheres = null;

      // Null entries are dropped before the count check, so two valid centres are needed after
      // filtering.
      pts = DA.Util_RemoveNullRefs(pts);
      if (!DA.Util_EnsureNonNullCount(pts, 2))
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Insufficient points for a Swing curve, you need at least 2");
      else
      {
        double r0 = double.NaN;
        // Input index 1 is the plane parameter, not the radius; the radius is input 2.
        if (!DA.GetData(2, ref r0)) return;
        // The absolute value is taken, so a negative radius acts like its positive value.
        r0 = Math.Abs(r0);

        if (r0 < 1e-16)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Radius cannot be zero");
        else
        {
          GH_Plane plane = null;
          DA.GetData<GH_Plane>(1, ref plane);

          tSpheres = BaseSpheres(pts, r0);
        }
      }

      // Only the circles output is written, and it receives spheres; when validation fails it
      // receives null.
      DA.SetDataList(2, tSpheres);
    }

    /// <summary>
    /// Get tangent Spheres
    /// </summary>
    private List<Sphere> BaseSpheres(List<GH_Point> pointTargets, double r0)
    {

      List<Sphere> spheres = new List<Sphere>(pointTargets.Count);
      Sphere tempSphere = new Sphere(pointTargets[0].Value, r0);

      spheres.Add(tempSphere);
      // If a centre lies inside the previous sphere, the closest point is on that sphere's
      // surface, so the new sphere encloses the old one instead of touching it from outside.
      for (int i = 1; i < pointTargets.Count; i++)
      {
        // evaluate closest point on previous sphere
        Point3d tanPt = tempSphere.ClosestPoint(pointTargets[i].Value);

        // generate sphere tangent to the previous one
        tempSphere = new Sphere(pointTargets[i].Value, pointTargets[i].Value.DistanceTo(tanPt));
        spheres.Add(tempSphere);
      }
      return spheres;
    }

    public override GH_Exposure Exposure => GH_Exposure.hidden;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{3EDC4FBD-24C6-43de-AAA8-5BDF0704373D}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => null;
  }
}
