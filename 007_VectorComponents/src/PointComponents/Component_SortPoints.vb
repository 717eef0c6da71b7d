' Sorts a list of points by X, then Y, then Z, and also outputs, for each sorted position, the
' original input index. Each non-null point is paired with its index in PointIndexCombo, and
' List.Sort orders the pairs through CompareTo. The original GH_Point items are then emitted in
' that order. Invalid points are kept and sorted to the front, while null entries are dropped.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace PointComponents
  Public Class Component_SortPoints
    Inherits GH_Component

    Private Class PointIndexCombo
      Implements IComparable(Of PointIndexCombo)

      ' Data members
      Public Valid As Boolean
      Public Point As Point3d
      Public Index As Integer

      ' Constructors
      Public Sub New(ByVal pt As Point3d, ByVal index As Integer)
        Me.Point = pt
        Me.Index = index
        Me.Valid = pt.IsValid
      End Sub

      ' Sorting methods
      Public Function CompareTo(ByVal other As PointIndexCombo) As Integer Implements IComparable(Of PointIndexCombo).CompareTo
        ' Valid points are compared with Point3d.CompareTo, which looks at X first, so (1,5,0)
        ' comes before (2,0,0). Any invalid point ranks below every valid one, and two invalid
        ' points compare as equal.
        If Valid Then
          If other.Valid Then
            Return Point.CompareTo(other.Point)
          Else
            Return 1
          End If
        ElseIf other.Valid Then
          Return -1
        End If

        Return 0
      End Function
    End Class

    Public Sub New()
      MyBase.New("排序多点", "Sort Pt", "按欧几里得坐标排序多点(首先x,然后y,然后z)", _
                 "向量", "点")
      ' Preview is hidden, since the output only reorders geometry that already exists.
      Hidden = True
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SortPoints_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{4E86BA36-05E2-4cc0-A0F5-3AD57C91F04E}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要排序的多点", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "P", "已排序的多点", GH_ParamAccess.list)
      pManager.AddIntegerParameter("索引", "I", "点索引映射", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim points As New List(Of GH_Point)()
      If Not DA.GetDataList(0, points) Then Return
      If points.Count = 0 Then Return

      Dim comboList As New List(Of PointIndexCombo)(points.Count)
      For i As Integer = 0 To points.Count - 1
        ' Null entries are skipped; every other entry is kept, invalid points included, so both
        ' outputs have as many items as the input has non-null items.
        If points(i) Is Nothing Then Continue For
        comboList.Add(New PointIndexCombo(points(i).Value, i))
      Next
      ' List.Sort is not stable, so equal points or several invalid ones may not keep their input
      ' order.
      comboList.Sort()

      Dim sortedPoints As New List(Of GH_Point)(points.Count)
      Dim sortedIndex As New List(Of GH_Integer)(points.Count)
      For i As Integer = 0 To comboList.Count - 1
        Dim item As PointIndexCombo = comboList(i)

        ' The original goo is output rather than item.Point, so the same point objects come
        ' through, only reordered. For input [(3,0,0),(1,0,0)] this gives [(1,0,0),(3,0,0)] with
        ' indices [1,0].
        sortedPoints.Add(points(item.Index))
        sortedIndex.Add(New GH_Integer(item.Index))
      Next

      DA.SetDataList(0, sortedPoints)
      DA.SetDataList(1, sortedIndex)
    End Sub
  End Class

End Namespace
