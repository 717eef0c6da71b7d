' Triangulates a point list in a plane and reports, for each point, the indices of the points it
' is joined to, plus the joining edges as lines. Null points are dropped, and the rest are handed
' to TwoDUtil.MapPointsToPlane, which fills a Node2List and two transforms or reports its
' LastError. The Delaunay connectivity is solved on those nodes. It is then read twice: once to
' build an integer tree with one branch per point, and once to emit each edge a single time as a
' line between the original 3D points.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class Component_Connectivity
  Inherits Grasshopper.Kernel.GH_Component

  Public Sub New()
    MyBase.New("Delaunay边", "Con", "Delaunay连接", "网格", "三角剖分")

  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.Connectivity_24x24
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{DB2A4D25-23FA-4887-8983-EE5293CC82C0}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPointParameter("点", "P", "用于三角剖分的点", GH_ParamAccess.list)
    pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若未提供，则使用最拟合平面。", GH_ParamAccess.item, Plane.WorldXY)
    pManager(1).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddIntegerParameter("连接", "C", "拓扑连接图", GH_ParamAccess.tree)
    pManager.AddLineParameter("边", "E", "此连接图的边", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As Kernel.IGH_DataAccess)
    Dim pts = New List(Of GH_Point)()
    Dim basePlane = Plane.Unset
    If (Not DA.GetDataList(Of GH_Point)(0, pts)) Then Return
    '验证接口
    DA.GetData(1, basePlane)
    ' Null entries are removed before the count check, so the three-point minimum and every index
    ' in both outputs refer to the cleaned list, not the raw input.
    If (DA.Util_CountNullRefs(Of GH_Point)(pts) > 0) Then pts = DA.Util_RemoveNullRefs(Of GH_Point)(pts)
    If (pts.Count < 3) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于三角剖分的点不够。你至少需要3个。")
      Return
    End If

    Dim toPlaneXform = New Transform()
    Dim toWorldXform = New Transform()
    Dim nodes As Grasshopper.Kernel.Geometry.Node2List = Nothing
    If (Not TwoDUtil.MapPointsToPlane(pts, basePlane, toPlaneXform, toWorldXform, nodes)) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
      Return
    End If

    ' The tolerance 0.001 and the False flag are passed to the solver as they stand; the Voronoi
    ' component passes True in the same slot.
    Dim connectivity As Kernel.Geometry.Delaunay.Connectivity = Kernel.Geometry.Delaunay.Solver.Solve_Connectivity(nodes, 0.001, False)
    '*********************************************************
    '* 任何时候解决方案都不是一个不好的想法 最后(超级安全性)
    '*********************************************************
    If (connectivity Is Nothing) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "连接无法被解算")
      Return
    End If

    '发送树
    Dim treeOutput = New DataTree(Of GH_Integer)
    Dim parentP = DA.ParameterTargetPath(0)
    For i = 0 To connectivity.Count - 1
      ' Each point gets its own branch under the target path of input 0, e.g. parent {0} and point
      ' 5 give {0;5}; EnsurePath creates the branch even when a point has no connections, so
      ' branch count always equals connectivity.Count.
      Dim p As Grasshopper.Kernel.Data.GH_Path = parentP.AppendElement(i)
      treeOutput.EnsurePath(p)
      Dim clist As List(Of Integer) = connectivity.GetConnections(i)
      If (clist IsNot Nothing) Then
        For idx = 0 To clist.Count - 1
          treeOutput.Add(New GH_Integer(clist(idx)), p)
        Next
      End If
    Next
    DA.SetDataTree(0, treeOutput)
    '去行取样点绘制它们之间的连接图
    Dim lines = New List(Of GH_Line)()
    For i = 0 To connectivity.Count - 1
      Dim clist As List(Of Integer) = connectivity.GetConnections(i)
      If (clist Is Nothing OrElse clist.Count = 0) Then Continue For
      For j = 0 To clist.Count - 1
        ' The i < neighbour test keeps each undirected edge once: if 2 lists 7 and 7 lists 2, only
        ' the pass with i = 2 adds the line; lines use pts, so they lie between the original 3D
        ' points.
        If (i < clist(j)) Then lines.Add(New GH_Line(New Line(pts(i).Value, pts(clist(j)).Value)))
      Next
    Next
    DA.SetDataList(1, lines)
  End Sub

End Class
