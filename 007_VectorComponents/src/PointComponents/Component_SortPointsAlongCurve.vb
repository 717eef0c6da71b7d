' Sorts points by where they lie along a curve, using the parameter of each point's closest curve
' point as the sort key. Each point is paired with its input index and that parameter. The pairs
' are sorted ascending, and the original GH_Point items are output with their input indices. Null
' and invalid points are dropped, so both outputs can be shorter than the input.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace PointComponents
  Public Class Component_SortPointsAlongCurve
    Inherits GH_Component

    Private Class PointIndexCombo
      Implements IComparable(Of PointIndexCombo)

      ' Data members
      Public Point As Point3d
      Public Index As Integer
      Public Param As Double

      ' Constructors
      Public Sub New(ByVal pt As Point3d, ByVal index As Integer, ByVal param As Double)
        Me.Point = pt
        Me.Index = index
        Me.Param = param
      End Sub

      ' Sorting methods
      Public Function CompareTo(ByVal other As PointIndexCombo) As Integer Implements IComparable(Of PointIndexCombo).CompareTo
        ' Only the curve parameter is compared. Two points whose closest point on the curve is the
        ' same compare as equal, and since List.Sort is unstable their order is not fixed.
        Return Param.CompareTo(other.Param)
      End Function
    End Class

    Public Sub New()
      MyBase.New("沿曲线排序", "AlongCrv", "沿曲线排序多点", _
                 "向量", "点")
      Hidden = True
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SortAlongCurve_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{59AAEBF8-6654-46b7-8386-89223C773978}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要排序的多点", GH_ParamAccess.list)
      pManager.AddCurveParameter("曲线", "C", "排序所沿着的点", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "P", "已排序的多点", GH_ParamAccess.list)
      pManager.AddIntegerParameter("索引", "I", "点索引映射", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim points As New List(Of GH_Point)()
      Dim curve As Curve = Nothing
      If Not DA.GetDataList(0, points) Then Return
      If points.Count = 0 Then Return
      ' The curve is read only after the points check passes, so an empty point list returns
      ' before the curve is fetched.
      If Not DA.GetData(1, curve) Then Return

      Dim comboList As New List(Of PointIndexCombo)(points.Count)
      For i As Integer = 0 To points.Count - 1
        If points(i) Is Nothing Then Continue For
        Dim point As Point3d = points(i).Value
        If Not point.IsValid Then Continue For

        Dim t As Double
        ' t receives the curve parameter of the nearest curve point. On a line whose domain runs
        ' from 0 to 10 along X, points (7,1,0) and (2,-3,0) get t values of 7 and 2.
        curve.ClosestPoint(point, t)

        comboList.Add(New PointIndexCombo(point, i, t))
      Next
      ' Sorting by ascending t follows the curve's direction from its start. In the example above,
      ' (2,-3,0) comes first and the index output is [1,0].
      comboList.Sort()

      Dim sortedPoints As New List(Of GH_Point)(comboList.Count)
      Dim sortedIndex As New List(Of GH_Integer)(comboList.Count)
      For i As Integer = 0 To comboList.Count - 1
        ' The item is looked up in the input list by its stored index, so the output keeps the
        ' original point objects.
        sortedPoints.Add(points(comboList(i).Index))
        sortedIndex.Add(New GH_Integer(comboList(i).Index))
      Next

      DA.SetDataList(0, sortedPoints)
      DA.SetDataList(1, sortedIndex)
    End Sub
  End Class
End Namespace
