Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace PointComponents
  ''' <summary>
  ''' Finds the N points of C nearest to P, returned nearest first. Invalid and null cloud entries
  ''' are skipped, and so are points farther away than the current N-th nearest.
  ''' </summary>
  Public Class Component_ClosestPoints
    Inherits GH_Component

    Public Sub New()
      MyBase.New("最相近多点", "CPs", "查找一组点内最相近的多点", _
                 "向量", "点")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要用来搜索的点", GH_ParamAccess.item)
      pManager.AddPointParameter("云", "C", "要搜索的点云", GH_ParamAccess.list)
      pManager.AddIntegerParameter("总数", "N", "要搜索的最相近点数", GH_ParamAccess.item, 3)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("最相近点", "P", "[C]中最相近[P]的点", GH_ParamAccess.list)
      pManager.AddIntegerParameter("CP索引", "i", "最相近点的索引", GH_ParamAccess.list)
      pManager.AddNumberParameter("距离", "D", "[P]和[C](i)间的距离", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim pt As New Point3d(Point3d.Unset)
      Dim cp As New List(Of GH_Point)()
      Dim n As Integer
      If Not DA.GetData(0, pt) Then Return
      If Not DA.GetDataList(1, cp) Then Return
      If Not DA.GetData(2, n) Then Return

      If Not pt.IsValid Then Return
      If cp.Count = 0 Then Return
      ' N sets the size of the result arrays, so it must be at least 1 before they are allocated.
      If n < 1 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须是正整数")
        Return
      End If

      ' Prepare storage areas for the closest point indices and distances
      Dim indices As Integer() = New Integer(n - 1) {}
      Dim distances As Double() = New Double(n - 1) {}

      ' Initialize components of the indices and distances
      For i As Integer = 0 To indices.Length - 1
        ' -1 marks an empty slot. Filled slots always come before empty ones, which the output
        ' loop relies on.
        indices(i) = -1
        ' MaxValue keeps the array sorted ascending and lets any real distance be placed ahead of
        ' an empty slot.
        distances(i) = Double.MaxValue
      Next

      ' Iterate over the complete set of points and compute their
      ' distance from the defined point
      For i As Integer = 0 To cp.Count - 1
        If cp(i) Is Nothing Then Continue For
        If cp(i).IsValid = False Then Continue For

        Dim d As Double = pt.DistanceTo(cp(i).Value)

        ' Determine if this point is closer than any of the
        ' stored points in the closest point array
        Dim idx As Integer = Array.BinarySearch(distances, d)
        ' BinarySearch returns the bitwise complement of the insertion index when there is no
        ' exact match, and Xor -1 undoes it. Example: distances {1, 4, Max} and d = 2 give -2,
        ' which becomes 1.
        If idx < 0 Then idx = idx Xor (-1)

        ' If we are closer than anything seen so far, insert the
        ' new index and distance into the appropriate place
        If idx < indices.Length Then
          ' Shift the tail right by one and drop the last entry, so distances stay sorted for the
          ' next BinarySearch.
          For j As Integer = indices.Length - 1 To idx + 1 Step -1
            indices(j) = indices(j - 1)
            distances(j) = distances(j - 1)
          Next

          indices(idx) = i
          distances(idx) = d
        End If
      Next

      ' Prepare output solution lists
      Dim cpList As New List(Of GH_Point)(n)
      Dim ciList As New List(Of Integer)(n)
      Dim cdList As New List(Of Double)(n)

      ' Fill output solution lists
      For i As Integer = 0 To indices.Length - 1
        ' Fewer valid points than N leaves empty slots at the end, so the output lists can be
        ' shorter than N.
        If indices(i) < 0 Then Exit For

        cpList.Add(cp(indices(i)))
        ciList.Add(indices(i))
        cdList.Add(distances(i))
      Next

      ' Set the solution values
      DA.SetDataList(0, cpList)
      DA.SetDataList(1, ciList)
      DA.SetDataList(2, cdList)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PointSetCPMultiple_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{446014C4-C11C-45a7-8839-C45DC60950D6}")
      End Get
    End Property
  End Class

End Namespace
