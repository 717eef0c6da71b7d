' Removes points lying within a tolerance of one another, using a spatial tree to find each
' point's nearest already-kept neighbour. SolveInstance wraps every valid input point in a
' PointIndex carrying its input index and a weight of 1, builds a bounding box for the tree, then
' inserts points one at a time. When the nearest tree item is within tolerance, m_mode decides
' whether that neighbour's weight grows, the neighbour is marked culled, or both are merged into a
' weighted average that is tested again. Tree items with positive weight become the three outputs.
' The menu switches the mode and re-solves, and Write/Read persist it.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports System.ComponentModel
Imports Grasshopper.Kernel.Geometry.SpatialTrees
Imports System.Windows.Forms

Namespace PointComponents

  Public Class Component_CullDuplicate
    Inherits GH_Component

    ''' <summary>
    ''' These numeric values are what Write stores and Read casts back, so renumbering them would
    ''' change how saved files load.
    ''' </summary>
    Private Enum CullMode
      LeaveOne = 1
      CullAll = 2
      Average = 3
    End Enum

    Private m_mode As CullMode = CullMode.Average

    Public Sub New()
      MyBase.New("剔除重复", "CullPt", "剔除在公差内重合的点", "向量", "点")
      UpdateMessage()
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.CullDuplicatePoints_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New System.Guid("{6EAFFBB2-3392-441a-8556-2DC126AA8910}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "要被操作的点", GH_ParamAccess.list)
      pManager.AddNumberParameter("公差", "T", "接近度公差距离", GH_ParamAccess.item, 0.1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "P", "已剔除的点", GH_ParamAccess.list)
      pManager.AddIntegerParameter("索引", "I", "已剔除点的索引映射", GH_ParamAccess.list)
      pManager.AddIntegerParameter("价位", "V", "按输出点来表示输入点的数值", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      ' Collect inputs
      Dim pts As New List(Of GH_Point)
      Dim tol As Double = 0.0
      If Not DA.GetDataList(0, pts) Then Return
      If Not DA.GetData(1, tol) Then Return

      ' Build the bounding box around all the points. This is
      ' necessary to initialize the spatial tree for explosion proof search.
      Dim bbox As Rhino.Geometry.BoundingBox = Rhino.Geometry.BoundingBox.Empty
      Dim coreList As New List(Of PointIndex)(pts.Count)
      For i = 0 To pts.Count - 1
        If pts(i) IsNot Nothing AndAlso pts(i).IsValid Then
          Dim pi As New PointIndex
          pi.Index = i
          pi.Point = pts(i).Value
          pi.Weight = 1
          coreList.Add(pi)
          bbox.Union(pi.Point)
        End If
      Next
      ' Inflates by 1% of the diagonal but at least 0.001, so points on the box edge stay inside
      ' and coincident points still get a non-zero box; e.g. a diagonal of 50 grows the box by
      ' 0.5.
      bbox.Inflate(Math.Max(bbox.Diagonal.Length * 0.01, 0.001)) 'Safety

      ' Exit early on empty input set
      If coreList.Count = 0 Then Return

      ' Exit early on single point input
      If coreList.Count = 1 Then
        DA.SetDataList(0, {coreList(0).Point})
        DA.SetDataList(1, {coreList(0).Index})
        DA.SetDataList(2, {coreList(0).Weight})
        Return
      End If

      ' Build spatial tree
      Dim tree As New Node3d(Of PointIndex)(AddressOf PointIndexCoordinates, bbox, 30)
      ' The first point goes in unconditionally, which is why the loop below starts at index 1.
      tree.Add(coreList(0))

      For i = 1 To coreList.Count - 1

        Dim p As PointIndex = coreList(i)

        ' Repeats only in Average mode: the merged point replaces p and is tested again, since
        ' moving to the average can bring it within tolerance of another kept point.
        Do 'Loop fix for average mode
          Dim found = tree.NearestItem(p)
          ' No neighbour exists when the tree is empty, which can happen after Average mode
          ' removed its only item.
          If found Is Nothing Then
            ' First point cannot be a duplicate
            tree.Add(p)
            Exit Do
          Else

            ' Check distance
            Dim neighbour As PointIndex = found.Item
            Dim d As Double = p.Point.DistanceTo(neighbour.Point)
            ' A NaN distance is treated as not being a duplicate.
            If d > tol OrElse Double.IsNaN(d) Then
              ' Point is not within tolerance of its neighbour so
              ' there is no risk of a duplicate
              tree.Add(p)
              Exit Do
            End If

            ' Duplicate is within tolerance of its nearest neighbour
            Select Case m_mode
              ' The incoming point is dropped and counted on the kept one, so its weight ends up
              ' as the number of input points it stands for.
              Case CullMode.LeaveOne
                neighbour.Weight += 1
                Exit Do
              ' Weight -1 hides the neighbour from the output and p is dropped too; the neighbour
              ' stays in the tree, so later points near it are matched to it and dropped as well.
              Case CullMode.CullAll
                neighbour.Weight = -1
                Exit Do
              ' The neighbour leaves the tree and is merged with p as a weighted mean; e.g.
              ' neighbour (0,0,0) weight 2 and p (0.3,0,0) weight 1 give (0.1,0,0) weight 3. The
              ' result gets index -1 because it no longer matches a single input, and the loop
              ' tests it again instead of adding it directly.
              Case CullMode.Average
                tree.Remove(found.GlobalIndex)
                Dim x As Double = neighbour.Point.X * neighbour.Weight + p.Point.X * p.Weight
                Dim y As Double = neighbour.Point.Y * neighbour.Weight + p.Point.Y * p.Weight
                Dim z As Double = neighbour.Point.Z * neighbour.Weight + p.Point.Z * p.Weight
                Dim w As Integer = neighbour.Weight + p.Weight
                Dim divisor As Double = 1.0 / w
                x *= divisor
                y *= divisor
                z *= divisor
                p = New PointIndex
                p.Point = New Rhino.Geometry.Point3d(x, y, z)
                p.Index = -1
                p.Weight = w
              ' Any other mode value exits without adding p.
              Case Else
                Exit Do
            End Select

          End If

        Loop

      Next

      ' Sort out surviving points
      Dim survivors As List(Of PointIndex) = tree.ItemsGlobal
      Dim points As New List(Of GH_Point)(survivors.Count)
      Dim map As New List(Of GH_Integer)(survivors.Count)
      Dim value As New List(Of GH_Integer)(survivors.Count)
      For Each pi In survivors
        ' Items marked -1 by CullAll are filtered out here; kept items always have a weight of at
        ' least 1.
        If pi.Weight > 0 Then
          points.Add(New GH_Point(pi.Point))
          map.Add(New GH_Integer(pi.Index))
          value.Add(New GH_Integer(pi.Weight))
        End If
      Next

      ' Set outputs
      DA.SetDataList(0, points)
      DA.SetDataList(1, map)
      DA.SetDataList(2, value)

    End Sub
    ''' <summary>
    ''' Coordinate callback the tree uses to place each PointIndex.
    ''' </summary>
    Private Sub PointIndexCoordinates(pi As PointIndex, ByRef x As Double, ByRef y As Double, ByRef z As Double)
      x = pi.Point.X
      y = pi.Point.Y
      z = pi.Point.Z
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
      Dim mi_l As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "保留一个(&L)", AddressOf Menu_LeaveOneClicked, True, m_mode = CullMode.LeaveOne)
      Dim mi_c As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "剔除全部(&C)", AddressOf Menu_CullAllClicked, True, m_mode = CullMode.CullAll)
      Dim mi_a As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "平均(&A)", AddressOf Menu_AverageClicked, True, m_mode = CullMode.Average)
      mi_l.ToolTipText = "保留一个，剔除其他重合点"
      mi_c.ToolTipText = "剔除全部重合点"
      mi_a.ToolTipText = "将全部重合点合并成一个"
    End Sub
    Private Sub Menu_LeaveOneClicked(sender As Object, e As EventArgs)
      ' Choosing the active mode is ignored; otherwise the change is recorded for undo and forces
      ' a new solution, because the outputs depend on the mode.
      If (m_mode <> CullMode.LeaveOne) Then
        RecordUndoEvent("点剔除模式")
        m_mode = CullMode.LeaveOne
        UpdateMessage()
        ExpireSolution(True)
      End If
    End Sub
    Private Sub Menu_CullAllClicked(sender As Object, e As EventArgs)
      If (m_mode <> CullMode.CullAll) Then
        RecordUndoEvent("点剔除模式")
        m_mode = CullMode.CullAll
        UpdateMessage()
        ExpireSolution(True)
      End If
    End Sub
    Private Sub Menu_AverageClicked(sender As Object, e As EventArgs)
      If (m_mode <> CullMode.Average) Then
        RecordUndoEvent("点剔除模式")
        m_mode = CullMode.Average
        UpdateMessage()
        ExpireSolution(True)
      End If
    End Sub
    Private Sub UpdateMessage()
      Select Case m_mode
        Case CullMode.LeaveOne
          Message = "保留一个"
        Case CullMode.CullAll
          Message = "剔除全部"
        Case CullMode.Average
          Message = "平均"
      End Select
    End Sub
    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetInt32("CullMode", CInt(m_mode))
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' 3 is Average, used when the file has no CullMode entry.
      Dim mode As Integer = 3
      reader.TryGetInt32("CullMode", mode)
      m_mode = CType(mode, CullMode)
      UpdateMessage()
      Return MyBase.Read(reader)
    End Function

    <DebuggerDisplay("{DebuggerDisplay}")>
    Private Class PointIndex
      Public Point As Rhino.Geometry.Point3d
      Public Index As Integer
      Public Weight As Integer
      <EditorBrowsable(EditorBrowsableState.Never)>
      Public ReadOnly Property DebuggerDisplay As String
        Get
          ' Debugger text shows input index, coordinates to two decimals, and weight.
          Return String.Format("[{3}]({0:0.00},{1:0.00},{2:0.00}) w={4}", Point.X, Point.Y, Point.Z, Index, Weight)
        End Get
      End Property
    End Class

  End Class
End Namespace
