' A Grasshopper component that scatters points over a rectangle. It follows the same sequence as
' the box version: read the inputs, check the count and the region, then let a nested
' RectangleSolver run the Populate method of PopulationSolver. RectangleSolver supplies the
' rectangle's bounding box and draws two normalized parameters for each candidate point, so every
' candidate lies on the rectangle's plane.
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


Public Class Component_PopulateRectangle
  Inherits GH_Component
  Public Sub New()
    MyBase.New("填充2D", "Pop2D", "用点填充平面区域", "向量", "栅格")
  End Sub

  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.Populate2D_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{E2D958E8-9F08-44f7-BF47-A684882D0B2A}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    ' The default region is a 20 by 10 rectangle on the world XY plane.
    Dim r As New Rectangle3d(Plane.WorldXY, 20, 10)
    pManager.AddRectangleParameter("区域", "R", "定义关于点插入的2D区域的矩形", GH_ParamAccess.item, r)
    pManager.AddIntegerParameter("总数", "N", "要添加的点数", GH_ParamAccess.item, 100)
    pManager.AddIntegerParameter("种子", "S", "插入物的随机种子", GH_ParamAccess.item, 1)
    pManager.AddPointParameter("点", "P", "(可选)预先存在的种群", GH_ParamAccess.list)
    ' The pre-existing population input is the only optional one.
    pManager(3).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddPointParameter("种群", "P", "插入点的种群", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim r As Rectangle3d = Rectangle3d.Unset
    Dim count As Integer = 0
    Dim seed As Integer = 0
    Dim existing As New List(Of Point3d)

    If (Not DA.GetData(0, r)) Then Return
    If (Not DA.GetData(1, count)) Then Return
    If (Not DA.GetData(2, seed)) Then Return
    ' The result is ignored, so when the input has no points, existing stays empty.
    DA.GetDataList(3, existing)

    ' A count of zero produces nothing and no message, while a negative count is reported as an
    ' error.
    If (count = 0) Then Return
    If (count < 0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须为正值")
      Return
    End If

    If (Not r.IsValid) Then Return
    ' The check fails only when both the width and the height interval are zero. A rectangle
    ' collapsed to a line segment still passes.
    If (r.X.Length = 0 AndAlso r.Y.Length = 0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "区域不能是奇点")
      Return
    End If

    ' A fresh solver for each solve makes the output repeatable for the same seed and inputs.
    Dim s As New RectangleSolver(r, seed)
    Dim population As Point3dList = s.Populate(count, existing)
    DA.SetDataList(0, population)
  End Sub

  Private Class RectangleSolver
    Inherits PopulationSolver

    Private m_rectangle As Rectangle3d

    Public Sub New(ByVal rectangle As Rectangle3d, ByVal seed As Integer)
      MyBase.New(seed)
      m_rectangle = rectangle
    End Sub

    Protected Overrides Function BoundingBox() As BoundingBox
      Return m_rectangle.BoundingBox
    End Function

    Protected Overrides Function NextPoint() As Point3d
      ' Two draws in [0,1) are used as normalized width and height parameters; (0, 0) gives the
      ' rectangle's plane-origin corner and (1, 1) the opposite corner.
      Return m_rectangle.PointAt(RandomNumber(), RandomNumber())
    End Function
  End Class
End Class
End Namespace
