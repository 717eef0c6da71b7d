' A Grasshopper component that fills a box with randomly placed points. SolveInstance reads the
' region, the count, the seed and an optional list of existing points, and checks them. It then
' builds a nested BoxSolver and passes the count and existing points to the Populate method
' inherited from PopulationSolver. BoxSolver supplies the two members that PopulationSolver needs:
' the box's bounding box, and candidate points drawn from the seeded Random of the base class.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Collections
Imports System.Drawing
Imports Grasshopper.Kernel.Data
Imports System.Collections.Generic
Imports System

Namespace PointComponents


Public Class Component_PopulateBox
  Inherits GH_Component
  Public Sub New()
    MyBase.New("填充3D", "Pop3D", "用点填充空间区域", "向量", "栅格")
  End Sub

  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.Populate3D_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{E202025B-DC8E-4c51-AE19-4415B172886F}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    ' The default region is a 10 by 10 by 2 box on the world XY plane.
    Dim b As New Box(Plane.WorldXY, New Interval(0, 10), New Interval(0, 10), New Interval(0, 2))
    pManager.AddBoxParameter("区域", "R", "用于定义点插入的3D区域的方盒", GH_ParamAccess.item, b)
    pManager.AddIntegerParameter("总数", "N", "要添加的点数", GH_ParamAccess.item, 100)
    pManager.AddIntegerParameter("种子", "S", "插入物的随机种子", GH_ParamAccess.item, 1)
    pManager.AddPointParameter("点", "P", "(可选)预先存在的种群", GH_ParamAccess.list)
    ' Only the existing-points input may be left without data.
    pManager(3).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddPointParameter("种群", "P", "插入点的种群", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim region As Box = Box.Unset
    Dim count As Integer = 0
    Dim seed As Integer = 0
    Dim existing As New List(Of Point3d)

    If (Not DA.GetData(0, region)) Then Return
    If (Not DA.GetData(1, count)) Then Return
    If (Not DA.GetData(2, seed)) Then Return
    ' The return value is ignored, so when no points are supplied, existing stays an empty list.
    DA.GetDataList(3, existing)

    ' A zero count ends quietly with no output, while a negative count raises an error.
    If (count = 0) Then Return
    If (count < 0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须为正值")
      Return
    End If

    If (Not region.IsValid) Then Return
    ' A box is rejected only when all three extents are zero. A flat box, with Z from 0 to 0 for
    ' example, passes and gives coplanar points.
    If (region.X.Length = 0 AndAlso region.Y.Length = 0 AndAlso region.Z.Length = 0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "区域不能是奇点")
      Return
    End If

    ' Each solve creates a new solver, so Random restarts from the seed and the same inputs give
    ' the same sequence of draws.
    Dim s As New BoxSolver(region, seed)
    Dim population As Point3dList = s.Populate(count, existing)
    DA.SetDataList(0, population)
  End Sub

  Private Class BoxSolver
    Inherits PopulationSolver

    Private m_box As Box

    Public Sub New(ByVal region As Box, ByVal seed As Integer)
      MyBase.New(seed)
      m_box = region
    End Sub

    Protected Overrides Function BoundingBox() As BoundingBox
      Return m_box.BoundingBox
    End Function

    Protected Overrides Function NextPoint() As Point3d
      ' Box.PointAt takes normalized parameters, so three draws in [0,1) place the point inside
      ' the box; (0.5, 0.5, 0.5) would be its center. Arguments are evaluated left to right, so
      ' the first draw sets the X parameter.
      Return m_box.PointAt(RandomNumber(), RandomNumber(), RandomNumber())
    End Function
  End Class
End Class
End Namespace
