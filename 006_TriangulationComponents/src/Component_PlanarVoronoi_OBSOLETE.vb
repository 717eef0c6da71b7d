' Builds planar Voronoi cells for a point list, optionally clipped to a box and rounded by a
' radius. The points are mapped to 2D nodes, and duplicate nodes are nullified. A boundary polygon
' is then taken either from the box's section by the plane (BoxPlaneBoundary) or from the nodes'
' bounding box. Cells are solved by brute force when the m_brute_force flag is set or fewer than
' 20 nodes exist; otherwise they are solved from a Delaunay connectivity. The flag is shared by
' the context menu, the component message and Write/Read, and each change re-runs the solution.
' The output curves are transformed back to world space in the same order as the cells, with
' Nothing kept for cells that fail.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class Component_PlanarVoronoi_OBSOLETE
  Inherits Grasshopper.Kernel.GH_Component

  ''' <summary>
  ''' When True, the brute-force Voronoi solver is used regardless of point count; toggled from the
  ''' menu and saved under the key BruteForceOverride.
  ''' </summary>
  Protected m_brute_force As Boolean = False

  Public Sub New()
    MyBase.New("泰森多边形", "泰森多边形", "一组点的平面泰森多边形", "网格", "三角剖分")
    ' Called here so the message label matches the initial flag before any menu click or file
    ' read.
    UpdateMessage()
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPointParameter("点", "P", "用于泰森多边形的点", GH_ParamAccess.list)
    pManager.AddNumberParameter("半径", "R", "(可选)单元半径", GH_ParamAccess.item)
    pManager.AddBoxParameter("方盒", "B", "Optional containment box for diagram.", GH_ParamAccess.item)
    pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若未提供，则使用最拟合平面。", GH_ParamAccess.item, Plane.WorldXY)
    pManager(1).Optional = True
    pManager(2).Optional = True
    pManager(3).Optional = True
  End Sub
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddCurveParameter("单元", "C", "此泰森多边形的单元", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As Kernel.IGH_DataAccess)
    Dim pts = New List(Of GH_Point)()
    If (Not DA.GetDataList(Of GH_Point)(0, pts)) Then Return
    If (DA.Util_CountNullRefs(Of GH_Point)(pts) > 0) Then pts = DA.Util_RemoveNullRefs(Of GH_Point)(pts)

    If (pts.Count = 0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于泰森多边形的点不足。你至少需要一个。")
      Return
    End If
    ' Double.MaxValue marks "no radius supplied"; the exact comparison against it below selects
    ' plain polylines instead of radius-limited polycurves.
    Dim radius = Double.MaxValue
    DA.GetData(1, radius)
    ' Zero or negative radii are also raised to the tolerance, e.g. a tolerance of 0.01 and R = 0
    ' give a warning and R = 0.01; the MaxValue sentinel is never affected.
    If (radius < Grasshopper.Kernel.GH_Component.DocumentTolerance()) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "半径太小。")
      radius = Grasshopper.Kernel.GH_Component.DocumentTolerance()
    End If

    Dim basePlane = Plane.Unset
    DA.GetData(3, basePlane)

    Dim toPlaneXForm = New Transform()
    Dim toWorldXForm = New Transform()
    Dim nodes As Grasshopper.Kernel.Geometry.Node2List = Nothing
    If (Not TwoDUtil.MapPointsToPlane(pts, basePlane, toPlaneXForm, toWorldXForm, nodes)) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
      Return
    End If

    ' Nullified duplicates stay in the node list, so cell indices still line up with the cleaned
    ' points.
    Dim nullified As Int32 = nodes.NullifyDuplicates()
    If (nullified > 0) Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, nullified & "个重复点被发现。它们将在解决方案中被忽略。")

    Dim brep_box As GH_Box = Nothing
    DA.GetData(2, brep_box)
    Dim bounds As Kernel.Geometry.Node2List = Nothing
    If (brep_box IsNot Nothing) Then
      ' BoxPlaneBoundary returns Nothing when the plane misses the box or only touches it, which
      ' falls through to the bounding-box boundary below.
      bounds = BoxPlaneBoundary(brep_box.Value, basePlane)
    End If
    If (bounds Is Nothing) Then
      Dim minx As Double = Nothing
      Dim maxx As Double = Nothing
      Dim miny As Double = Nothing
      Dim maxy As Double = Nothing
      ' The four corners are appended as (minx,miny), (maxx,miny), (maxx,maxy), (minx,maxy), a
      ' counter-clockwise rectangle in node coordinates.
      nodes.BoundingBox(2.0, False, minx, maxx, miny, maxy)
      bounds = New Kernel.Geometry.Node2List()
      bounds.Append(New Kernel.Geometry.Node2(minx, miny))
      bounds.Append(New Kernel.Geometry.Node2(maxx, miny))
      bounds.Append(New Kernel.Geometry.Node2(maxx, maxy))
      bounds.Append(New Kernel.Geometry.Node2(minx, maxy))
    End If

    '获取邻居
    Dim cells As List(Of Kernel.Geometry.Voronoi.Cell2)

    ' Small inputs always take the brute-force path, e.g. 15 points ignore the menu setting; from
    ' 20 nodes on, the Delaunay connectivity, solved with the True flag, drives the cell solver
    ' unless the override is on.
    If (m_brute_force OrElse nodes.Count < 20) Then
      cells = Kernel.Geometry.Voronoi.Solver.Solve_BruteForce(nodes, bounds.InternalList)
    Else
      Dim connectivity As Kernel.Geometry.Delaunay.Connectivity = Kernel.Geometry.Delaunay.Solver.Solve_Connectivity(nodes, 0.001, True)
      cells = Kernel.Geometry.Voronoi.Solver.Solve_Connectivity(nodes, connectivity, bounds.InternalList)
    End If

    '*********************************************************
    '* 任何时候解决方案都不是一个不好的想法 最后(超级安全性)
    '*********************************************************
    If (cells Is Nothing) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "泰森多边形无法被解算。")
      Return
    End If

    '创建一个cull索引，其中我们修剪单元+绘制到画布
    Dim crvs = New List(Of GH_Curve)()
    For i = 0 To cells.Count - 1
      ' A Nothing entry is added rather than skipped, keeping crvs index-aligned with cells and
      ' therefore with the input points.
      If (cells(i) Is Nothing OrElse cells(i).C.Count < 2) Then
        crvs.Add(Nothing)
      Else
        ' Only an unsupplied radius reaches this branch; any supplied value, including one clamped
        ' above, produces a radius-limited polycurve per cell.
        If (radius = Double.MaxValue) Then
          Dim poly As Polyline = cells(i).ToPolyline()
          If (poly Is Nothing) Then
            crvs.Add(Nothing)
            Continue For
          End If
          Dim nc As Rhino.Geometry.PolylineCurve = New Rhino.Geometry.PolylineCurve(poly)
          crvs.Add(New GH_Curve(nc))
        Else
          Dim pc As PolyCurve = cells(i).ToPolyCurve(radius)
          If (pc Is Nothing) Then
            crvs.Add(Nothing)
            Continue For
          End If
          crvs.Add(New GH_Curve(pc))
        End If
      End If
    Next
    ' Cells are built in node coordinates, so each curve is mapped back with toWorldXForm; Nothing
    ' entries are skipped but stay in the list.
    For i = 0 To crvs.Count - 1
      If (crvs(i) Is Nothing) Then Continue For
      crvs(i).Value.Transform(toWorldXForm)
    Next
    DA.SetDataList(0, crvs)
  End Sub
  ''' <summary>
  ''' Intersects the box's 12 edges with the plane, keeps hits inside each edge, converts them to
  ''' plane (u,v), and returns their convex hull as the boundary polygon, or Nothing when the
  ''' plane misses the box or meets it only in a point or an edge.
  ''' </summary>
  Public Shared Function BoxPlaneBoundary(box As Box, plane As Plane) As Kernel.Geometry.Node2List
    '获取盒子边缘曲线
    Dim box_lines As List(Of Line) = New List(Of Line)(12)
    ' Edges 0–3 trace the bottom face (w = 0), 4–7 are the verticals, and 8–11 trace the top face
    ' (w = 1), covering all 12 box edges.
    box_lines.Add(New Line(box.PointAt(0.0, 0.0, 0.0), box.PointAt(1.0, 0.0, 0.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 0.0, 0.0), box.PointAt(1.0, 1.0, 0.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 1.0, 0.0), box.PointAt(0.0, 1.0, 0.0)))
    box_lines.Add(New Line(box.PointAt(0.0, 1.0, 0.0), box.PointAt(0.0, 0.0, 0.0)))
    box_lines.Add(New Line(box.PointAt(0.0, 0.0, 0.0), box.PointAt(0.0, 0.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 0.0, 0.0), box.PointAt(1.0, 0.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 1.0, 0.0), box.PointAt(1.0, 1.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(0.0, 1.0, 0.0), box.PointAt(0.0, 1.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(0.0, 0.0, 1.0), box.PointAt(1.0, 0.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 0.0, 1.0), box.PointAt(1.0, 1.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(1.0, 1.0, 1.0), box.PointAt(0.0, 1.0, 1.0)))
    box_lines.Add(New Line(box.PointAt(0.0, 1.0, 1.0), box.PointAt(0.0, 0.0, 1.0)))

    '将在面上找到最多6个点
    Dim plane_pts = New Kernel.Geometry.Node2List()
    ' Capacity is only an initial size; a plane through a box corner is hit by every edge meeting
    ' there, so more than six points can be appended.
    plane_pts.Capacity = 6

    '截线 xy平面
    Dim t As Double
    For i = 0 To box_lines.Count - 1
      If (Rhino.Geometry.Intersect.Intersection.LinePlane(box_lines(i), plane, t)) Then
        ' LinePlane gives a parameter on the infinite line, and edges parallel to the plane return
        ' False; 0..1 keeps only hits inside the edge segment.
        If (t >= 0.0 AndAlso t <= 1.0) Then
          Dim pt As Point3d = box_lines(i).PointAt(t)
          Dim u As Double
          Dim v As Double
          plane.ClosestParameter(pt, u, v)
          plane_pts.Append(New Kernel.Geometry.Node2(u, v))
        End If
      End If
    Next

    '如果相交点太多，那么现在它是一个凸包閉包
    Dim hull As List(Of Integer) = New List(Of Integer)()
    If (plane_pts.Count < 3) Then Return Nothing
    Grasshopper.Kernel.Geometry.ConvexHull.Solver.Compute(plane_pts, hull)
    If (hull.Count < 3) Then Return Nothing
    Dim hull_pts = New Kernel.Geometry.Node2List()
    For i = 0 To hull.Count - 1
      hull_pts.Append(plane_pts.Node(hull(i)))
    Next
    Dim area As Double = 0.0
    For i = 0 To hull_pts.Count - 1
      Dim na As Kernel.Geometry.Node2 = hull_pts.Node(i)
      Dim nb As Kernel.Geometry.Node2 = hull_pts.Node((i + 1) Mod hull_pts.Count)
      ' Shoelace sum, equal to twice the signed area: the square (0,0),(1,0),(1,1),(0,1) sums to
      ' 2, while a collinear hull sums to 0 and is rejected below.
      area += na.x * nb.y - nb.x * na.y
    Next
    If (Math.Abs(area) <= RhinoMath.ZeroTolerance) Then Return Nothing
    Return hull_pts
  End Function

  Private Sub UpdateMessage()
    ' The message label shows the brute-force state on the canvas and is cleared when the override
    ' is off.
    If (m_brute_force) Then
      Message = "暴力(&B)"
    Else
      Message = Nothing
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{EE9261AB-75A4-478f-B483-A50B755B07FD}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.Voronoi_24x24
    End Get
  End Property

  Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
    MyBase.AppendAdditionalComponentMenuItems(menu)
    ' The item's checked state mirrors m_brute_force, and clicking it runs BruteForce_Clicked.
    GH_DocumentObject.Menu_AppendItem(menu, "暴力(&B)", New EventHandler(AddressOf Me.BruteForce_Clicked), True, m_brute_force)
  End Sub

  Private Sub BruteForce_Clicked(sender As Object, e As EventArgs)
    ' The order matters: flip the flag, refresh the label, then expire the solution so
    ' SolveInstance reruns with the new solver choice.
    m_brute_force = Not m_brute_force

    UpdateMessage()

    ExpireSolution(True)
  End Sub

  Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
    writer.SetBoolean("BruteForceOverride", m_brute_force)
    Return MyBase.Write(writer)
  End Function
  Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
    ' The flag is reset first so a file without the key loads with the default rather than keeping
    ' the current in-memory value.
    m_brute_force = False
    If (reader.ItemExists("BruteForceOverride")) Then
      m_brute_force = reader.GetBoolean("BruteForceOverride")
    End If
    UpdateMessage()
    Return MyBase.Read(reader)
  End Function

End Class
