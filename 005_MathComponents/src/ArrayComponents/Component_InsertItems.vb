' Inserts items into a list at given indices and returns the lengthened list. A single index
' inserts all the items there as one block. Several indices take one item each, and a single item
' (or a null when none is given) is repeated to match the index count. With W true, indices wrap
' over Count + 1 slots, so the end of the list is a valid position; with W false, indices past the
' end pad the list with nulls through EnsureIndex. Later indices are shifted as earlier inserts
' land, so each index keeps referring to a position in the original list.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
  Public Class Component_InsertItems
    Inherits GH_Component
    '
    ' Methods
    '
    Public Sub New()
      MyBase.New("插入项", "Ins", "将一组项插入到列表中。", "集合", "列表")
    End Sub

    ''' <summary>
    ''' Pads the list with nulls so that Insert, which accepts positions up to Count, can use index.
    ''' missing counts the slots beyond Count, and values of 1 or less need no padding. Example:
    ''' Count = 3 and index = 6 give missing = 4, so an array of three nulls (upper bound missing -
    ''' 2 = 2) is appended, Count becomes 6, and inserting at 6 appends at the end.
    ''' </summary>
    Private Sub EnsureIndex(list As List(Of IGH_Goo), index As Integer)
      Dim missing As Integer = ((index + 1) - list.Count)
      If (missing > 1) Then
        If (missing = 2) Then
          list.Add(Nothing)
        Else
          Dim padding As IGH_Goo() = New IGH_Goo(missing - 2) {}
          list.AddRange(padding)
        End If
      End If
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("列表", "L", "要修改的列表", GH_ParamAccess.list)
      pManager.AddGenericParameter("项", "I", "要插入的项。若无项提供，则会插入空值。", GH_ParamAccess.list)
      pManager.AddIntegerParameter("索引", "i", "每个项的插入索引", GH_ParamAccess.list)
      pManager.AddBooleanParameter("换行", "W", "若true，索引将被换行", GH_ParamAccess.item, True)
      pManager(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("列表", "L", "已插入值的列表", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim list As New List(Of IGH_Goo)
      Dim items As New List(Of IGH_Goo)
      Dim indices As New List(Of Integer)
      Dim wrap As Boolean = False
      If DA.GetDataList(0, list) Then
        DA.GetDataList(1, items)
        If (DA.GetDataList(2, indices) AndAlso DA.GetData(3, wrap)) Then
          ' Without wrapping, an empty list is still accepted, because index 0 or a padded
          ' position can receive the items.
          If ((list.Count = 0) AndAlso wrap) Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法将值插入空列表中并换行索引。")
          ElseIf (indices.Count = 0) Then
            DA.SetDataList(0, list)
          Else
            Dim i As Integer
            If (items.Count = 0) Then
              items.Add(Nothing)
            End If
            If ((items.Count = 1) AndAlso (indices.Count > 1)) Then
              Do While (items.Count <> indices.Count)
                items.Add(items(0))
              Loop
            End If
            If (indices.Count = 1) Then
              If wrap Then
                ' The range is Count + 1 because inserting at Count appends; for Count = 3, the
                ' valid indices are 0 through 3.
                indices(0) = GH_MathUtil.WrapInteger(indices(0), (list.Count + 1))
              End If
              If (indices(0) < 0) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "不允许负指数")
              Else
                Me.EnsureIndex(list, indices(0))
                ' All items go in as one block starting at the index, so inserting {X,Y} at 1 into
                ' {A,B,C} gives {A,X,Y,B,C}.
                list.InsertRange(indices(0), items)
                DA.SetDataList(0, list)
              End If
            ElseIf (items.Count <> indices.Count) Then
              Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你应该提供等量的项和索引。")
            Else
              ' This first pass only normalizes out-of-range indices. Wrapped indices are written
              ' back, a negative index without wrapping aborts the solve, and a large index
              ' without wrapping pads the list. Indices already in range are left unchanged.
              For i = (indices.Count - 1) To 0 Step -1
                Dim index As Integer = indices(i)
                If ((index < 0) OrElse (index > list.Count)) Then
                  If wrap Then
                    index = GH_MathUtil.WrapInteger(index, (list.Count + 1))
                    indices(i) = index
                  Else
                    If (index < 0) Then
                      Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "不允许负指数")
                      Return
                    End If
                    Me.EnsureIndex(list, indices(i))
                  End If
                End If
              Next
              ' Each insert bumps every later-listed index that is at or after it by one, so that
              ' index still points at the same original element. Example: {A,B,C} with indices
              ' {1,1} and items {X,Y}. X goes to 1, the second index becomes 2, and the result is
              ' {A,X,Y,B,C}.
              For i = 0 To (indices.Count - 1) Step 1
                list.Insert(indices(i), items(i))
                For j As Integer = (i + 1) To (indices.Count - 1)
                  If (indices(j) >= indices(i)) Then
                    indices(j) += 1
                  End If
                Next
              Next
              DA.SetDataList(0, list)
            End If
          End If
        End If
      End If
    End Sub


    '
    ' Properties
    '
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{E2039B07-D3F3-40f8-AF88-D74FED238727}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return (GH_Exposure.primary Or GH_Exposure.obscure)
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.InsertItem_24x24
      End Get
    End Property
  End Class
End Namespace
