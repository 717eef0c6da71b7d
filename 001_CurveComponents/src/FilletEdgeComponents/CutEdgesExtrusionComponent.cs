/*
 * Builds a closed solid from a closed planar polyline by tilting a face up from each segment at
 * its own angle and cutting all faces at a top height. SolveInstance collects the polyline, two
 * heights and one angle per segment, converts angles from degrees when the angle input is set to
 * degrees, and calls ExtrudeAngled. Exceptions thrown there become warnings on the component.
 * ExtrudeAngled maps the polyline into World XY, builds and joins the faces there, caps them, and
 * maps the solid back into the polyline's own plane, which PolylinePlane derives from its
 * vertices.
 */
using System;
using Rhino.Geometry;
using Grasshopper.Kernel;
using System.Collections.Generic;
using Rhino;
using Rhino.Geometry.Intersect;
using Rhino.Collections;

namespace FilletEdgeComponents
{
  public sealed class CutEdgesExtrusionComponent : GH_Component
  {
    /// <summary>
    /// Copied from the angle input before each solution, because SolveInstance receives raw numbers
    /// and must know whether to convert them.
    /// </summary>
    private bool _useDegrees;

    public CutEdgesExtrusionComponent() : base("按角度挤出", "ExtrAng", "以角度挤出平面多重直线", "曲面", "Freeform") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("多重直线", "P", "基准多重直线", GH_ParamAccess.item);
      pManager.AddNumberParameter("基准高度", "Hb", "垂直部分的高度。", GH_ParamAccess.item, 1.0);
      pManager.AddNumberParameter("顶高", "Ht", "顶部曲面高度。", GH_ParamAccess.item, 2.0);
      pManager.AddAngleParameter("角度", "A", "每个多重直线的角度", GH_ParamAccess.list);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddBrepParameter("形状", "S", "已挤出的形状", GH_ParamAccess.item);
    }

    public override Guid ComponentGuid => new Guid("{AE57E09B-A1E4-4D05-8491-ABD232213BC9}");
    public override GH_Exposure Exposure => GH_Exposure.hidden;

    /// <summary>
    /// Params.Input[3] is the angle input added by AddAngleParameter; its UseDegrees setting is
    /// read once per solution, not once per iteration.
    /// </summary>
    protected override void BeforeSolveInstance()
    {
      _useDegrees = ((Grasshopper.Kernel.Parameters.Param_Number)Params.Input[3]).UseDegrees;
    }

    protected override void SolveInstance(IGH_DataAccess access)
    {
      Curve curve = null;
      double h0 = 0;
      double h1 = 0;
      var angles = new List<double>();

      if (!access.GetData(0, ref curve)) { return; }
      if (!access.GetData(1, ref h0)) { return; }
      if (!access.GetData(2, ref h1)) { return; }
      if (!access.GetDataList(3, angles)) { return; }

      // ExtrudeAngled expects radians; for example an input of 90 becomes about 1.5708, which
      // gives a vertical side face.
      if (_useDegrees)
      {
        for (var i = 0; i < angles.Count; i++)
        {
          angles[i] = RhinoMath.ToRadians(angles[i]);
        }
      }

      Polyline polyline;
      // Only curves that are exactly polylines get through; any other curve ends the iteration
      // with a warning and no output.
      if (!curve.TryGetPolyline(out polyline))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "此电池仅处理多重直线");
        return;
      }

      try
      {
        // Validation errors inside ExtrudeAngled are thrown as exceptions; the catch below turns
        // each one into a warning, so one bad input set does not stop other iterations.
        var brep = ExtrudeAngled(polyline, h0, h1, angles.ToArray());
        access.SetData(0, brep);
      }
      catch (Exception ex)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ex.Message);
      }
    }

    /// <summary>
    /// 保证以大致统一的角度挤出平面多重直线。
    /// 该算法与特定插入角度和高度在布尔类型操作中
    /// 无法统一地产生平坦或顶部曲面的封闭实体。
    /// 角度和基准高度似乎在大部分时间起效。
    /// 这一算法也不排斥凹面或凸面的多重直线。
    /// </summary>
    /// <param name="polyline">输入闭合的多直线。</param>
    /// <param name="height0">基形底部高度，任何向位都是可接受的做为起点，从该起始点向上向下均可测量。 </param>
    /// <param name="height1">基准上高度。这个平面的方向平行于被修剪的基础。 </param>
    /// <param name="angles">角度的数组，在切入基准之前，一个角度的个数应与多重直线的每一段匹配。</param>
    /// <returns>封闭实体布里银。</returns>
    public static Brep ExtrudeAngled(Polyline polyline, double height0, double height1, double[] angles)
    {
      // The checks come before any geometry work: closed polyline, positive top height, one angle
      // per segment, and each angle strictly between 0 and π.
      if (!polyline.IsClosed)
      {
        throw new ArgumentException("多重直线必须已封闭。");
      }

      if (height1 < 1.0E-6)
      {
        throw new ArgumentException("顶高必须是显著的正数。");
      }

      var segmentCount = polyline.SegmentCount;

      if (segmentCount != angles.Length)
      {
        throw new ArgumentException("此角度数组必须包含每个多重直线对应的一个值。");
      }
      
      foreach (var a in angles)
      {
        if (a < 1.0E-6) throw new ArgumentException("不允许使用零或负角度。");
        if (a > Math.PI - 1.0E-6) throw new ArgumentException("角度太大。");
      }
        
      // The plane is derived from the vertices, and the toXY and fromXY transforms are built from
      // it so all later work can assume z = 0.
      var polylinePlane = PolylinePlane(polyline);
      var toXY = Transform.PlaneToPlane(polylinePlane, Plane.WorldXY);
      var fromXY = Transform.PlaneToPlane(Plane.WorldXY, polylinePlane);

      // A copy is transformed, so the caller's polyline is left unchanged; the projection then
      // flattens to z = 0 any vertex that was off the plane.
      polyline = new Polyline(polyline);
      polyline.Transform(toXY);
      polyline.Transform(Transform.PlanarProjection(Plane.WorldXY));
      
      var edges = new Line[segmentCount];

      for (var i = 0; i < edges.Length; i++)
      {
        edges[i] = polyline.SegmentAt(i);
      }
      
      var edgePlanes = new Plane[segmentCount];

      for (var i = 0; i < edgePlanes.Length; i++)
      {
        var point = edges[i].PointAt(0.5);
        var xdir = edges[i].UnitTangent;
        // ydir starts as the in-plane left normal of the edge; rotating it by the angle about the
        // edge tilts it upward, so π/2 gives straight up (a vertical face) and smaller or larger
        // angles lean the face to one side or the other.
        var ydir = new Vector3d(-xdir.Y, xdir.X, 0.0);
        
        ydir.Rotate(angles[i], xdir);

        edgePlanes[i] = new Plane(point, xdir, ydir);
      }
      
      var plane0 = Plane.WorldXY;
      var plane1 = plane0;

      // The top cutting plane is World XY raised to height1; all cut edges end on it.
      plane1.OriginZ = height1;

      var cutEdges = new Line[segmentCount];

      for (var i = 0; i < cutEdges.Length; i++)
      {
        // Adds segmentCount before taking the modulo so that i = 0 wraps to the last segment
        // instead of giving -1.
        var previous = (i + segmentCount - 1) % segmentCount;

        var edgePlane0 = edgePlanes[i];
        var edgePlane1 = edgePlanes[previous];

        Line cutEdge;
        // Both edge planes contain vertex i, which is shared by edge i and the previous edge, so
        // their intersection is the slanted ridge line through that vertex; parallel planes give
        // no line and throw.
        if (!Intersection.PlanePlane(edgePlane0, edgePlane1, out cutEdge))
        {
          throw new ArgumentException($"角度[{previous}]和[{i}]不会产生有效的交集。");
        }

        double t;
        if (!Intersection.LinePlane(cutEdge, plane1, out t))
        {
          throw new ArgumentException($"边[{i}]与顶平面相交");
        }

        // The ridge is rebuilt to run from the base vertex up to where it meets the top plane, so
        // each side face is bounded by two such ridges.
        cutEdge = new Line(edges[i].From, cutEdge.PointAt(t));

        cutEdges[i] = cutEdge;
      }

      var faces = new List<Brep>();
      
      for (var i = 0; i < segmentCount; i++)
      {
        // The last segment wraps back to vertex 0.
        var next = (i + 1) % segmentCount;

        var pt0 = cutEdges[i].From;
        var pt1 = cutEdges[i].To;
        var pt2 = cutEdges[next].To;
        var pt3 = cutEdges[next].From;

        var face = NurbsSurface.CreateFromCorners(pt0, pt1, pt2, pt3);

        faces.Add(face.ToBrep());

        // With height0 zero, negative or NaN no vertical skirt is added, and the solid starts
        // directly at the polyline.
        if (!(height0 > 0.0))
        {
          continue;
        }
        
        // The skirt face hangs height0 straight down from the base edge of the same segment, below
        // z = 0.
        pt1 = new Point3d(pt0.X, pt0.Y, pt0.Z - height0);
        pt2 = new Point3d(pt3.X, pt3.Y, pt3.Z - height0);

        face = NurbsSurface.CreateFromCorners(pt0, pt1, pt2, pt3);

        faces.Add(face.ToBrep());
      }
      
      // All side faces and skirt faces must join into exactly one open brep; zero or several
      // pieces throw below.
      var breps = Brep.JoinBreps(faces, 1.0E-5);

      if (breps == null || breps.Length == 0)
      {
        throw new InvalidOperationException("无法将面组合到一个brep内。");
      }

      if (breps.Length > 1)
      {
        throw new InvalidOperationException("无法将面组合到单个brep内。");
      }
      
      var closedBrep = breps[0];

      // Capping closes the planar top at z = height1 and the planar bottom at z = 0, or at
      // -height0 when a skirt was added.
      closedBrep = closedBrep.CapPlanarHoles(1.0E-5);

      // Lifting by height0 puts the skirt's bottom back on the polyline's plane before the result
      // is mapped into that plane.
      closedBrep.Translate(0,0,height0);
      closedBrep.Transform(fromXY);

      return closedBrep;
    }

    /// <summary>
    /// Origin is vertex 0; the x direction comes from the first vertex that differs from it, and
    /// the y direction is the sum of the offsets of the later vertices from vertex 0.
    /// </summary>
    private static Plane PolylinePlane(Polyline polyline)
    {
      var xdir = Vector3d.Zero;
      var i = 1;

      // The test at the top of the loop means the increment runs once after xdir is set, so i
      // leaves pointing one past the vertex used for x.
      for (; i < polyline.SegmentCount; i++)
      {
        if (xdir.IsZero == false)
        {
          break;
        }

        xdir = polyline[i] - polyline[0];
      }

      if (xdir.IsZero)
      {
        throw new ArgumentException("在此多重直线上没有找到非零x轴方向。");
      }

      var ydir = Vector3d.Zero;
      // i is already past the vertex used for x (an extra increment here skipped one more, so a
      // triangle found no y direction).

      for (; i < polyline.SegmentCount; i++)
      {
        ydir += polyline[i] - polyline[0];
      }

      // Only vertices in line with the first two leave no y direction.
      if (ydir.IsZero)
      {
        throw new ArgumentException("在此多重直线上没有找到非零y轴方向。");
      }

      xdir.Unitize();
      ydir.Unitize();

      return new Plane(polyline[0], xdir, ydir);
    }
  }
}
