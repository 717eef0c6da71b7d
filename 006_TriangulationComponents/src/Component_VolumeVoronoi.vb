' Builds a 3D Voronoi diagram as one Brep cell per input point. It reads the points and an
' optional bounding box, drops invalid points, and derives a box from the points when none is
' supplied. For each point, a Cell3 is made from that point and the box, then sliced by every
' other non-coincident point. The result becomes a Brep, and its planar holes are capped if it is
' not solid. The two outputs are parallel lists, with a null entry wherever a cell fails, so each
' index matches a surviving input point.
Imports System.Drawing
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Linq
Imports Rhino.Collections
Imports Grasshopper.Kernel.Geometry.Voronoi

''' <summary>
''' 此类将表示您的新电池。
''' 始终从遵守GH_Component接口的类开始实现。
''' </summary>
Public Class Component_VolumeVoronoi
  Inherits GH_Component

#Region "Component tanent"
  ''' <summary>
  ''' 每个组件都必须具有唯一的Guid来标识它。
  ''' 它在服务器之间共享实例时非常重要。
  ''' </summary>
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{BA9BB57A-61CF-4207-A1C4-994E371BA4F9}")
    End Get
  End Property
  ''' <summary>
  ''' 如果有，则返回组件公开的图标。
  ''' </summary>
  Protected Overrides ReadOnly Property Icon() As Bitmap
    Get
              Return My.Resources.Resources.Voronoi3D_24x24
    End Get
  End Property
  ''' <summary>
      ''' 初始化GH_Component类的新实例。
      ''' </summary>
      Public Sub New()
          MyBase.New("泰森多边形3D", "Voronoi³",
   "一组点的体积泰森多面体",
      "网格", "三角剖分")
  End Sub
  ''' <summary>Determines in which cases this component should be visible</summary>
      Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
              Return GH_Exposure.secondary
    End Get
  End Property
#End Region

#Region "Register I/O"
  ''' <summary>
  ''' 使用pManager注册所有输入参数
  ''' </summary>
  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)

          ' List access delivers all points in one call, because each cell is sliced against every
          ' other point.
          pManager.AddPointParameter("点", "P", "用于泰森多边形的点", GH_ParamAccess.list)
          pManager.AddBoxParameter("方盒", "B", "(可选)图边界", GH_ParamAccess.item)
          ' When the box is omitted, bounds are computed from the points further down.
          pManager(1).Optional = True
  End Sub

  ''' <summary>
  ''' 使用pManager注册所有输出参数
  ''' </summary>
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)

          pManager.AddBrepParameter("单元", "C", "此3D泰森多面体的单元", GH_ParamAccess.list)
          pManager.AddBooleanParameter("边界", "B", "指示每个单元格否是为原始边界的一部分的布尔值列表", GH_ParamAccess.list)
  End Sub

#End Region

#Region "Solving instance"

  ''' <summary>
  ''' 这是每次解决方案过程时都会调用的方法。
  ''' </summary>
  ''' <param name="DA"></param>
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

          ' 声明占位符变量
          Dim pts As New List(Of Point3d)()
          Dim ghbox As GH_Box = Nothing

          ' 尝试从输入中获取数据
          If Not DA.GetDataList(0, pts) Then Return
          DA.GetData(1, ghbox)

          ' Walking backwards lets RemoveAt run without skipping the element that shifts into the
          ' removed slot.
          For i As Integer = pts.Count - 1 To 0 Step -1
              If Not pts(i).IsValid Then
                  pts.RemoveAt(i)
              End If
          Next
          ' This check comes after filtering, so input made entirely of invalid points also ends
          ' here.
          If pts.Count = 0 Then
              AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "必须提供至少一个有效的点")
              Return
          End If

          '如果未提供边界，请自行创建
          Dim bBox As Box

          If ghbox IsNot Nothing Then
              bBox = ghbox.Value
          Else
              Dim headers = New Point3dList(pts)
              bBox = New Box(headers.BoundingBox)
              'Inflating a box without volume takes care of the planar case
              If bBox.Volume = 0.0 Then
                  ' Flat or collinear input, such as points all at z=0, gives a zero-volume box,
                  ' so the box is grown on all three axes to give the cells room.
                  bBox.Inflate(1.0E-02, 1.0E-02, 1.0E-02)
              End If
          End If

          Dim breps = New List(Of GH_Brep)()
          Dim boundary = New List(Of GH_Boolean)()

          For i As Integer = 0 To pts.Count - 1
              ' 创建一个非剪切的莫顿单元
              Dim Cell = New Cell3(pts(i), bBox)
              Try
                  Dim allOtherPoints = New List(Of Point3d)(pts.Count - 1)
                  For j As Integer = 0 To pts.Count - 1
                      If i <> j Then
                          ' Any point within 1e-6 of the current point is left out of its slicing
                          ' set, and the warning repeats for each such pair visited.
                          If pts(i).DistanceTo(pts(j)) < 0.000001 Then
                              AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "两个重合点被忽略")
                          Else
                              allOtherPoints.Add(pts(j))
                          End If
                      End If
                  Next

                  Cell.Slice(allOtherPoints)

                  ' A cell with no facets adds nulls rather than being skipped, which keeps both
                  ' outputs aligned with the point indices.
                  If Cell.Facets.Count = 0 Then
                      breps.Add(Nothing)
                      boundary.Add(Nothing)
                      Continue For
                  End If

                  ' Try creating a solid brep
                  Dim BrepCell = Cell.ToBrep()
                  ' Only non-solid Breps are capped; if capping returns nothing, the open Brep is
                  ' output as is.
                  If (BrepCell IsNot Nothing) AndAlso (Not BrepCell.IsSolid) Then
                      ' This will result in a solid if all faces were created.
                      Dim capped_cell = BrepCell.CapPlanarHoles(GH_Component.DocumentTolerance())
                      If capped_cell IsNot Nothing Then
                          BrepCell = capped_cell
                      End If
                  End If

                  breps.Add(New GH_Brep(BrepCell))
                  ' The flag is true when BoundaryCount is positive, which the output describes as
                  ' a cell belonging to the original boundary.
                  boundary.Add(New GH_Boolean(Cell.BoundaryCount > 0))
              Catch ex As Exception
                  ' A failure in slicing or conversion nulls only this point's entries, and the
                  ' remaining points are still processed.
                  breps.Add(Nothing)
                  boundary.Add(Nothing)
                  Continue For
              End Try
          Next
          ' Both lists hold exactly one entry per valid input point, in input order.
          DA.SetDataList(0, breps)
          DA.SetDataList(1, boundary)


  End Sub
#End Region

End Class
