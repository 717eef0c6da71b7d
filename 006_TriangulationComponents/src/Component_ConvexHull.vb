' Computes the convex hull of a point list in a base plane. Null points are removed and at least
' two must remain; the points are mapped to 2D nodes by TwoDUtil.MapPointsToPlane. The hull solver
' returns node indices, which are turned into indices into the cleaned point list through each
' node's tag. A closed polyline of the original points goes to output 1. The same polyline is then
' projected onto the base plane for output 0, and the indices go to output 2.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class Component_ConvexHull
  Inherits Grasshopper.Kernel.GH_Component

  Public Sub New()
    MyBase.New("凸包", "外包", "计算一组点的平面凸包", "网格", "三角剖分")
  End Sub
  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPointParameter("点", "P", "用于凸包求解的点", GH_ParamAccess.list)
    pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若未提供，则使用最拟合平面。", GH_ParamAccess.item, Plane.WorldXY)
    pManager(1).Optional = True
  End Sub
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddCurveParameter("外包", "H", "基准面空间中的凸包", GH_ParamAccess.item)
    pManager.AddCurveParameter("外包(z)", "Hz", "世界空间中的凸包", GH_ParamAccess.item)
    pManager.AddIntegerParameter("索引", "I", "凸包上点的索引", GH_ParamAccess.list)
  End Sub
  Protected Overrides Sub SolveInstance(DA As Kernel.IGH_DataAccess)
    Dim pts = New List(Of GH_Point)()
    If (Not DA.GetDataList(Of GH_Point)(0, pts)) Then Return

    If (DA.Util_CountNullRefs(Of GH_Point)(pts) > 0) Then pts = DA.Util_RemoveNullRefs(Of GH_Point)(pts)
    If (pts.Count < 2) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "生成凸图的点不够。你至少需要两个。")
      Return
    End If

    Dim basePlane = Plane.Unset
    DA.GetData(1, basePlane)

    Dim toPlaneXForm = Transform.Unset
    Dim toWorldXForm = Transform.Unset
    Dim nodes As Grasshopper.Kernel.Geometry.Node2List = Nothing
    If (Not TwoDUtil.MapPointsToPlane(pts, basePlane, toPlaneXForm, toWorldXForm, nodes)) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
      Return
    End If

    Dim hullIdx = New List(Of Integer)()
    If (Not Kernel.Geometry.ConvexHull.Solver.Compute(nodes, hullIdx)) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "凸包无法被计算")
      Return
    End If

    '确定数据队列
    For i = 0 To hullIdx.Count - 1
      hullIdx(i) = nodes.Node(hullIdx(i)).tag
    Next

    Dim poly As Polyline = New Polyline()
    poly.Capacity = hullIdx.Count
    For i = 0 To hullIdx.Count - 1
      poly.Add(pts(hullIdx(i)).Value)
    Next
    ' The first point is repeated to close the curve; with only two hull points this gives a
    ' back-and-forth polyline.
    If (poly.Count > 1) Then poly.Add(poly(0))
    ' Segments shorter than 1% of the document tolerance are removed, e.g. a tolerance of 0.01
    ' drops segments under 0.0001.
    poly.DeleteShortSegments(0.01 * Grasshopper.Kernel.GH_Component.DocumentTolerance())

    ' The world-space hull is sent before poly is projected in place below, so output 1 is built
    ' from the unprojected 3D points.
    DA.SetData(1, poly)

    '转换世界Z(抽样面)上的点
    Dim rev As Transform = Transform.PlanarProjection(basePlane)
    poly.Transform(rev)

    DA.SetData(0, poly)
    DA.SetDataList(2, hullIdx)
  End Sub
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{9D0C5284-EA24-4f9f-A183-EF57FC48B5B8}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.ConvexHull_24x24
    End Get
  End Property
End Class
