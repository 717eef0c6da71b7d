namespace AnalysisComponents
{
  using System;
  using Grasshopper.Kernel;
  using Rhino.Geometry;
  using Rhino;

  /// <summary>
  /// Grasshopper component that turns a curve that is exactly a polyline into three centre points:
  /// vertex average, length-weighted edge average and area centroid. Each output is set only when
  /// its point is valid.
  /// </summary>
  public class Component_PolygonCenterPoint : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_PolygonCenterPoint class.
    /// </summary>
    public Component_PolygonCenterPoint() : base("多边形中心", "PCen", "查找多重直线的中心点(平均值)。", "曲线", "Analysis") { }

    protected override void RegisterInputParams (GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter ("多重直线", "P", "要平均的多重直线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams (GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("中心(点)", "Cv", "多重直线顶点的平均值", GH_ParamAccess.item);
      pManager.AddPointParameter("中心(边)", "Ce", "多重直线边的平均值", GH_ParamAccess.item);
      pManager.AddPointParameter("中心(面)", "Ca", "多重直线形状的面积质心", GH_ParamAccess.item);
    }

    protected override void SolveInstance (IGH_DataAccess DA)
    {
      Curve Polycurve = null;
      if (!DA.GetData (0, ref Polycurve))
        return;

      Polyline polygon;
      // Only curves that are exactly polylines go on. Smooth curves stop here with a warning and
      // leave every output empty.
      if (!Polycurve.TryGetPolyline(out polygon))
      {
        AddRuntimeMessage (GH_RuntimeMessageLevel.Warning, "无法将输入曲线转换为多重直线");
        return;
      }

      Point3d vertexCenter = VertexCenter(polygon);
      Point3d edgeCenter = EdgeCenter(polygon);
      Point3d areaCenter = AreaCenter(polygon);

      // AreaCenter returns Point3d.Unset for open or non-planar input, so the area output stays
      // empty while the other two are still set.
      if (vertexCenter.IsValid) DA.SetData(0, vertexCenter);
      if (edgeCenter.IsValid) DA.SetData(1, edgeCenter);
      if (areaCenter.IsValid) DA.SetData(2, areaCenter);
    }

    // The vertex center of a polygon is simply the average of all vertex points.
    private Point3d VertexCenter(Polyline polygon)
    {
      Point3d vertexCenter = Point3d.Origin;

      // A closed polyline repeats its first vertex as its last, so that copy is skipped and the
      // divisor drops by one. Example: a closed square stored as 5 points averages 4 of them.
      bool IsClosed = polygon.IsClosed;
      int VertexCount = polygon.Count;

      for (int i = 0; i < VertexCount; i++)
      {
        if (i == VertexCount - 1 & IsClosed) break;
        vertexCenter += polygon[i];
      }

      if (IsClosed) vertexCenter /= VertexCount - 1;
      else vertexCenter /= VertexCount;
        
      return vertexCenter;
    }

    // The edge center of a polygon is the average of the edge midpoints, weighted by edge length
    private Point3d EdgeCenter(Polyline polygon)
    {
      Point3d edgeCenter = Point3d.Origin;
      double totalEdgeLength = 0.0;

      bool IsClosed = polygon.IsClosed;
      int VertexCount = polygon.Count;

      // Edges run between consecutive stored vertices, so the closing edge of a closed polyline is
      // already covered by its repeated last point.
      for (int i = 0; i < VertexCount - 1; i++)
      {
        Point3d ptI = polygon[i];
        Point3d ptII = polygon[i + 1];
        double edgeLength = ptI.DistanceTo(ptII);

        totalEdgeLength += edgeLength;
        // The midpoint is weighted by edge length. Example: edges of length 1 and 3 add their
        // midpoints in a 1:3 ratio, so one long edge outweighs many short ones.
        edgeCenter += 0.5 * (ptI + ptII) * edgeLength;

      }
      // If every edge has zero length, this divides by zero and the result is not valid, so no
      // edge centre is output.
      edgeCenter /= totalEdgeLength;

      return edgeCenter;
    }

    // The area center of a polygon is the area centroid of the entire polygon.
    private Point3d AreaCenter(Polyline polygon)
    {
      // Some preliminary error checking: areacentroid requires a closed polygon    
      if (!polygon.IsClosed)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "非封闭多边形的面积质心无法被计算");
        return Point3d.Unset;
      }

      // Preliminaries for dealing with nonplanar polygons:      
      int VertexCount = polygon.Count;
      bool IsPlanar = true;
      // This quick test treats the polygon as planar only when every vertex after the first lies
      // at Z≈0. Any tilted or raised polygon goes through the plane fit below.
      for (int i = 1; i < VertexCount; i++)
      {
        if (Math.Abs(polygon[i].Z) > 1e-6)
        {
          IsPlanar = false;
          break;
        }
      }

      Transform worldToPolygon = Transform.Identity;
      Transform polygonToWorld = Transform.Identity;

      if (!IsPlanar)
      {
        Plane polygonPlane;
        double error;
        if (Plane.FitPlaneToPoints(polygon, out polygonPlane, out error) == PlaneFitResult.Failure)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "非平面多边形的面积质心无法 被计算");
          return Point3d.Unset;
        }
        // The fit is rejected when its deviation exceeds ten times the document tolerance, so
        // clearly warped polygons produce no centroid.
        if (error > 10 * DocumentTolerance())  // GHC-specific tolerance
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "非平面多边形的面积质心无法 被计算");
          return Point3d.Unset;
        }
        worldToPolygon = Transform.PlaneToPlane(polygonPlane, Plane.WorldXY);
        polygonToWorld = Transform.PlaneToPlane(Plane.WorldXY, polygonPlane);
        // This changes the polyline in place. The vertex and edge centres were computed earlier,
        // so they still use world coordinates.
        polygon.Transform(worldToPolygon);
      }

      // Now, just proceed with the standard algorithm: compute the area of the polygon.
      double A = 0.0;
      for (int j = 0; j < VertexCount - 1; j++)
      {
        double ptXj = polygon[j].X;
        double ptYj = polygon[j].Y;
        double ptXjp1 = polygon[j + 1].X;
        double ptYjp1 = polygon[j + 1].Y;
        // Shoelace sum over consecutive vertex pairs, which gives the signed area once halved. It
        // is positive for counter-clockwise order and negative for clockwise order.
        A += ptXj * ptYjp1 - ptXjp1 * ptYj;
      }
      A *= 0.5;
      
      // The area centroid is the average of the polygon points, weighted by their triangular area components.
      double centroidX = 0.0;
      double centroidY = 0.0;
      for (int j = 0; j < VertexCount - 1; j++)
      {
        double ptXj = polygon[j].X;
        double ptYj = polygon[j].Y;
        double ptXjp1 = polygon[j + 1].X;
        double ptYjp1 = polygon[j + 1].Y;
        centroidX += (ptXj + ptXjp1) * (ptXj * ptYjp1 - ptXjp1 * ptYj);
        centroidY += (ptYj + ptYjp1) * (ptXj * ptYjp1 - ptXjp1 * ptYj);
      }
      // Dividing by the signed area cancels the sign of the sums, so the centroid is the same in
      // either winding. If the area is zero, this divides by zero.
      centroidX = 1.0 / (6.0 * A) * centroidX;
      centroidY = 1.0 / (6.0 * A) * centroidY;
      Point3d areaCenter = new Point3d(centroidX, centroidY, 0.0);

      // We need to account for the polygon having been nonplanar or nonhorizontal.
      if (!IsPlanar)
        areaCenter.Transform(polygonToWorld);

      return areaCenter;
    }

    public override Guid ComponentGuid
    {
      get  { return new Guid("{59E94548-CEFD-4774-B3DE-48142FC783FB}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary; }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return CurveComponents.Properties.Resources.PolygonCenter_24x24; }
    }
  }

  /// <summary>
  /// Upgrades saved files from the first version of this component to the next by adding the
  /// edge-centre output. The upgrade object below then moves it on to the current component.
  /// </summary>
  public class Upgrade_PolygonCenterComponent : IGH_UpgradeObject
  {
    public Guid UpgradeFrom
    {
      get { return new Guid("{7BD7B551-CA79-4f01-B95A-7E9AB876F24D}"); }
    }

    public Guid UpgradeTo
    {
      get { return new Guid("{87E7F480-14DC-4478-B1E6-2B8B035D9EDC}"); }
    }

    public DateTime Version
    {
      get { return new DateTime(2011, 12, 07, 16, 30, 0); }
    }

    public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
    {
      // Cast the old component to an IGH_Component.
      
      IGH_Component original_component = target as IGH_Component;
      // Returning null tells Grasshopper the object could not be upgraded.
      if (original_component == null) return null; // This component is not an IGH_Component.

      // Instantiate new component and perform any custom modifications.
      IGH_Component the_new_one = GH_UpgradeUtil.SwapComponents(original_component, UpgradeTo);
      
      // Add extra output param for the edge center.
      Grasshopper.Kernel.Parameters.Param_Point p = new Grasshopper.Kernel.Parameters.Param_Point();
      p.Name = "中心(边)";
      p.NickName = "Ce";
      p.Description = "多重直线边的平均值";
      // The new output is appended after the existing ones. This relies on the target component
      // placing the edge output next in order.
      the_new_one.Params.RegisterOutputParam(p);

      return the_new_one;
    }
  }

  /// <summary>
  /// Second upgrade step, into the current component, which adds the area-centroid output at the
  /// end.
  /// </summary>
  public class Upgrade_PolygonCenterComponent2 : IGH_UpgradeObject
  {
    public Guid UpgradeFrom
    {
      get { return new Guid("{87E7F480-14DC-4478-B1E6-2B8B035D9EDC}"); }
    }

    public Guid UpgradeTo
    {
      get { return new Guid("{59E94548-CEFD-4774-B3DE-48142FC783FB}"); }
    }

    public DateTime Version
    {
      get { return new DateTime(2013, 9, 23, 10, 45, 0); }
    }

    public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
    {
      // Cast the old component to an IGH_Component.

      IGH_Component original_component = target as IGH_Component;
      if (original_component == null) return null; // This component is not an IGH_Component.

      // Instantiate new component and perform any custom modifications.
      IGH_Component the_new_one = GH_UpgradeUtil.SwapComponents(original_component, UpgradeTo);

      // Add extra output param for the area center.
      Grasshopper.Kernel.Parameters.Param_Point p = new Grasshopper.Kernel.Parameters.Param_Point();
      p.Name = "中心(面)";
      p.NickName = "Ca";
      p.Description = "多重直线形状的面积质心";
      the_new_one.Params.RegisterOutputParam(p);

      return the_new_one;
    }
  }
}
