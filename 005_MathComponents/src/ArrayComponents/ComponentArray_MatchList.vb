' Two Grasshopper components take a variable set of list inputs and return one output list per
' input. Component_MatchListLongest pads each shorter, non-empty list up to the longest input
' length, using the padding mode held in m_mode. Component_MatchListCrossReference steps through
' index combinations across the non-empty inputs with an odometer-style counter and keeps the
' combinations that the cross mode in m_mode allows. In both classes, the mode is chosen from the
' context menu. Each menu handler records an undo step, stores the new mode and expires the
' solution so that SolveInstance runs again with it. Write and Read persist the mode under a named
' integer key.
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace ArrayComponents
  Public Class Component_MatchListLongest
    Inherits Component_MatchListAbstract

    ''' <summary>
    ''' Write stores these values as integers and Read casts them back, so the existing numbers must
    ''' stay fixed if new modes are added.
    ''' </summary>
    Private Enum PaddingMode
      None = 0
      RepeatFirst = 1
      RepeatLast = 2
      Interpolate = 3
      RepeatWrapped = 4
      RepeatFlipped = 5
    End Enum
#Region "Constructors"
    Public Sub New()
      MyBase.New("最长列表", "Long", "将一组列表增长到它们之间最大的长度", "集合", "列表")
    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' The field starts at RepeatLast, and Read falls back to the same value, 2, when restoring.
    ''' </summary>
    Private m_mode As PaddingMode = PaddingMode.RepeatLast
#End Region

#Region "Component Parameters"
    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.LongestList_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quarternary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{8440FD1B-B6E0-4bdb-AA93-4EC295C213E9}")
      End Get
    End Property
#End Region

#Region "Solver"
    ''' <summary>
    ''' Reads every input list and finds the largest count. Each input is then written to the output
    ''' at the same index, padded when it is non-empty but shorter. When all inputs are empty,
    ''' nothing is written.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      ' The mode label is set once per solution, on the first iteration, instead of once for every
      ' data match.
      If DA.Iteration = 0 Then
        Select Case m_mode
          Case PaddingMode.None
            Message = Nothing
          Case PaddingMode.RepeatLast
            Message = "重复最后"
          Case PaddingMode.RepeatFirst
            Message = "重复最先"
          Case PaddingMode.Interpolate
            Message = "内插"
          Case PaddingMode.RepeatFlipped
            Message = "翻转"
          Case PaddingMode.RepeatWrapped
            Message = "换行"
        End Select
      End If

      Dim args As New List(Of List(Of IGH_Goo))
      Dim maxDataCount As Integer = 0

      For i As Integer = 0 To Params.Input.Count - 1
        Dim accesser As New List(Of IGH_Goo)
        DA.GetDataList(i, accesser)
        args.Add(accesser)
        maxDataCount = Math.Max(maxDataCount, accesser.Count)
      Next

      ' Every input is empty, so no output is assigned at all.
      If maxDataCount = 0 Then
        Exit Sub
      End If

      For i As Integer = 0 To args.Count - 1
        Dim arg As List(Of IGH_Goo) = args(i)

        ' Empty lists and lists already at full length pass through unchanged. Only non-empty
        ' shorter lists are padded, because an empty list has no item to repeat.
        If arg.Count > 0 AndAlso arg.Count < maxDataCount Then
          Select Case m_mode
            Case PaddingMode.RepeatFirst
              ' Copies are inserted at the front, so [A, B] padded to 4 becomes A, A, A, B, with
              ' the original items kept at the end.
              Dim first As IGH_Goo = arg(0)
              While arg.Count <> maxDataCount
                arg.Insert(0, first)
              End While
              DA.SetDataList(i, arg)
            Case PaddingMode.RepeatLast
              ' [A, B] padded to 4 becomes A, B, B, B; every padding slot refers to the same last
              ' item.
              Dim last As IGH_Goo = arg(arg.Count - 1)
              While arg.Count <> maxDataCount
                arg.Add(last)
              End While
              DA.SetDataList(i, arg)
            Case PaddingMode.Interpolate
              Dim list As New List(Of IGH_Goo)
              For t As Integer = 0 To maxDataCount - 1
                ' Maps output position t onto the source list. A shorter non-empty list exists
                ' here, so maxDataCount is at least 2 and the divisor is never zero.
                ' Integer division rounds down, and since arg.Count is below maxDataCount every
                ' source item is used. For 2 items padded to 4, t = 0..3 gives 0, 0, 1, 1,
                ' giving A, A, B, B.
                Dim index As Integer = (t * arg.Count) \ maxDataCount

                ' The result already lies between 0 and arg.Count - 1; the clamp keeps it there.
                If index < 0 Then
                  index = 0
                ElseIf index >= arg.Count Then
                  index = arg.Count - 1
                End If

                list.Add(arg(index))
              Next
              DA.SetDataList(i, list)
            Case PaddingMode.RepeatWrapped
              Dim list As New List(Of IGH_Goo)
              ' The index starts at -1 so that the first increment reads item 0, and it wraps to 0
              ' past the end. For example, [A, B, C] padded to 7 gives A, B, C, A, B, C, A.
              Dim index As Integer = -1

              For t As Integer = 0 To maxDataCount - 1
                index = index + 1
                If index >= arg.Count Then
                  index = 0
                End If

                list.Add(arg(index))
              Next

              DA.SetDataList(i, list)
            Case PaddingMode.RepeatFlipped
              Dim list As New List(Of IGH_Goo)
              ' A back-and-forth walk that turns at each end without repeating the end item. For
              ' example, [A, B, C] padded to 7 gives A, B, C, B, A, B, C.
              Dim index As Integer = -1
              Dim forward As Boolean = True

              For t As Integer = 0 To maxDataCount - 1
                If forward Then
                  index = index + 1
                  If index >= arg.Count Then
                    ' The Max here and the Min below keep a one-item list on index 0, so its item
                    ' simply repeats. Without them, the turn would land on -1 or 1, which is
                    ' outside a one-item list.
                    index = Math.Max(arg.Count - 2, 0)
                    forward = False
                  End If
                Else
                  index = index - 1
                  If index < 0 Then
                    index = Math.Min(1, arg.Count - 1)
                    forward = True
                  End If
                End If

                list.Add(arg(index))
              Next

              DA.SetDataList(i, list)
          End Select
        Else
          DA.SetDataList(i, arg)
        End If
      Next i
    End Sub
#End Region

#Region "Menu Items"

    ''' <summary>
    ''' Each item's check mark reflects the current m_mode, and each click is routed to the matching
    ''' handler below.
    ''' </summary>
    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As ToolStripDropDown)
      Dim item1 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "重复最先(&R)", AddressOf Menu_RepeatFirstClicked, True, m_mode = PaddingMode.RepeatFirst)
      Dim item2 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "重复最后(&R)", AddressOf Menu_RepeatLastClicked, True, m_mode = PaddingMode.RepeatLast)

      Dim item3 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "内插(&I)", AddressOf Menu_InterpolateClicked, True, m_mode = PaddingMode.Interpolate)
      Dim item4 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "换行(&W)", AddressOf Menu_RepeatWrappedClicked, True, m_mode = PaddingMode.RepeatWrapped)
      Dim item5 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "翻转(&F)", AddressOf Menu_RepeatFlippedClicked, True, m_mode = PaddingMode.RepeatFlipped)

      item1.ToolTipText = "重复短列表中第一项。"
      item2.ToolTipText = "重复短列表中最后项。"
      item3.ToolTipText = "重复短列表中全部项。"
      item4.ToolTipText = "一遍遍重复整个列表。"
      item5.ToolTipText = "来回重复整个列表。"
    End Sub

    ''' <summary>
    ''' All the handlers follow one pattern. They do nothing when the mode is already selected.
    ''' Otherwise they record the undo event before changing m_mode, so the previous mode can be
    ''' restored, and then expire the solution to recompute the outputs.
    ''' </summary>
    Private Sub Menu_RepeatFirstClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> PaddingMode.RepeatFirst Then
        RecordUndoEvent("重复最先")
        m_mode = PaddingMode.RepeatFirst
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_RepeatLastClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> PaddingMode.RepeatLast Then
        RecordUndoEvent("重复最后")
        m_mode = PaddingMode.RepeatLast
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_InterpolateClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> PaddingMode.Interpolate Then
        RecordUndoEvent("重复内插")
        m_mode = PaddingMode.Interpolate
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_RepeatWrappedClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> PaddingMode.RepeatWrapped Then
        RecordUndoEvent("重复换行")
        m_mode = PaddingMode.RepeatWrapped
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_RepeatFlippedClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> PaddingMode.RepeatFlipped Then
        RecordUndoEvent("重复翻转")
        m_mode = PaddingMode.RepeatFlipped
        ExpireSolution(True)
      End If
    End Sub
#End Region

#Region "(De)serialization"
    ''' <summary>
    ''' The key name must match the one that Read looks up.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetInt32("PaddingMode", CInt(m_mode))
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' 2 is RepeatLast, the field's initial mode, and is kept when the key cannot be read.
      Dim mode As Integer = 2
      reader.TryGetInt32("PaddingMode", mode)
      m_mode = CType(mode, PaddingMode)
      Return MyBase.Read(reader)
    End Function
#End Region
  End Class
  ''' <summary>
  ''' Outputs one list per non-empty input. The lists are built by stepping through index
  ''' combinations across those inputs and keeping the combinations the cross mode allows. Items at
  ''' the kept indices are appended in parallel, so all outputs share one length.
  ''' </summary>
  Public Class Component_MatchListCrossReference
    Inherits Component_MatchListAbstract

    ''' <summary>
    ''' Write stores these values as integers and Read casts them back, so the existing numbers must
    ''' stay fixed.
    ''' </summary>
    Private Enum CrossMode
      None = 0
      Holistic = 1
      Diagonal = 2
      Coincident = 3
      LowerTriangle = 4
      LowerTriangleStrict = 5
      UpperTriangle = 6
      UpperTriangleStrict = 7
    End Enum
#Region "Constructors"
    Public Sub New()
      MyBase.New("交叉参考", "CrossRef", "从多个列表交叉参考数据", "集合", "列表")
    End Sub
#End Region

#Region "Fields"

    Private m_mode As CrossMode = CrossMode.Holistic
#End Region

#Region "Component Parameters"
    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.CrossReference_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quarternary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{36947590-F0CB-4807-A8F9-9C90C9B20621}")
      End Get
    End Property
#End Region

#Region "Solver"
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      If DA.Iteration = 0 Then
        Select Case m_mode
          Case CrossMode.None
            Message = Nothing
          Case CrossMode.Holistic
            Message = "整体"
          Case CrossMode.Diagonal
            Message = "对角"
          Case CrossMode.Coincident
            Message = "重合"
          Case CrossMode.LowerTriangle
            Message = "下三角"
          Case CrossMode.LowerTriangleStrict
            Message = "(严)下三角"
          Case CrossMode.UpperTriangle
            Message = "上三角"
          Case CrossMode.UpperTriangleStrict
            Message = "(严)上三角"
        End Select
      End If

      Dim args As New List(Of List(Of IGH_Goo))
      Dim accessors As New List(Of List(Of IGH_Goo))
      Dim counters As New List(Of Integer)
      Dim limits As New List(Of Integer)
      Dim indices As New List(Of Integer)

      ' Empty inputs are left out of the enumeration and receive no output. The indices list
      ' records the input position of each kept list, so that results go back to the right output.
      For i As Integer = 0 To Params.Input.Count - 1
        Dim arg As New List(Of IGH_Goo)
        DA.GetDataList(i, arg)

        If arg.Count <> 0 Then
          indices.Add(i)
          counters.Add(0)
          ' Each limit is the last valid index of its list, which is the point at which Increment
          ' resets the counter and carries to the next one.
          limits.Add(arg.Count - 1)
          args.Add(arg)
          accessors.Add(New List(Of IGH_Goo))
        End If
      Next

      'Total number of combinations is a function of the number of provided lists.
      'Accumulated product of the size of ALL lists.
      If counters.Count = 0 Then
        Exit Sub
      End If

      ' Starting one below zero makes the first Increment produce the all-zero combination, so
      ' that combination is not skipped.
      counters(0) = -1
      ' The first counter changes fastest. For [A, B] and [X, Y, Z], the combinations come as
      ' (0,0), (1,0), (0,1), (1,1), (0,2), (1,2), six in all. The loop ends when the carry runs
      ' past the last counter.
      While Increment(counters, limits, 0)
        Select Case m_mode
          Case CrossMode.Diagonal
            ' Only combinations in which every counter is equal are skipped. With a single input,
            ' every combination qualifies, so the output ends up empty.
            Dim judge As Boolean = True
            For j As Integer = 1 To counters.Count - 1
              If counters(j) <> counters(0) Then
                judge = False
                Exit For
              End If
            Next
            If judge Then
              Continue While
            End If
          Case CrossMode.Coincident
            ' A combination is skipped if any two counters share an index, not only neighbouring
            ' ones. With two lists of 3 items, six of the nine pairs remain.
            For j As Integer = 0 To counters.Count - 2
              For k As Integer = (j + 1) To counters.Count - 1
                If counters(j) = counters(k) Then
                  Continue While
                End If
              Next
            Next
          Case CrossMode.LowerTriangle
            ' The lower modes keep combinations whose counters never increase from one list to the
            ' next. For two lists of 3 items, this leaves (0,0), (1,0), (2,0), (1,1), (2,1),
            ' (2,2). The strict form also rejects equal neighbours and leaves (1,0), (2,0), (2,1).
            For j As Integer = counters.Count - 1 To 1 Step -1
              If counters(j) > counters(j - 1) Then
                Continue While
              End If
            Next
          Case CrossMode.LowerTriangleStrict
            For j As Integer = counters.Count - 1 To 1 Step -1
              If counters(j) >= counters(j - 1) Then
                Continue While
              End If
            Next
          Case CrossMode.UpperTriangle
            ' The upper modes mirror this: they keep counters that never decrease, or that
            ' strictly increase in the strict form.
            For j As Integer = counters.Count - 1 To 1 Step -1
              If counters(j) < counters(j - 1) Then
                Continue While
              End If
            Next
          Case CrossMode.UpperTriangleStrict
            For j As Integer = counters.Count - 1 To 1 Step -1
              If counters(j) <= counters(j - 1) Then
                Continue While
              End If
            Next
        End Select

        ' Each surviving combination appends one item to every output, which keeps the outputs
        ' parallel. Holistic and None apply no filter above, so they keep every combination.
        For j As Integer = 0 To args.Count - 1
          Dim index As Integer = counters(j)
          If index <= limits(j) Then
            accessors(j).Add(args(j)(index))
          End If
        Next
      End While

      For i As Integer = 0 To accessors.Count - 1
        DA.SetDataList(indices(i), accessors(i))
      Next i
    End Sub

    ''' <summary>
    ''' Advances the counters like an odometer. A counter below its limit is increased by one and
    ''' True is returned. A counter at its limit resets to 0 and carries into the next counter.
    ''' False is returned once the carry passes the last counter, which ends the enumeration with
    ''' all counters back at 0.
    ''' </summary>
    Private Function Increment(ByVal offsets As List(Of Integer), ByVal lengths As List(Of Integer), ByVal index As Integer) As Boolean
      If index >= offsets.Count Then
        Return False
      End If

      If lengths(index) < 0 Then
        Return Increment(offsets, lengths, index + 1)
      End If

      If offsets(index) >= lengths(index) Then
        offsets(index) = 0
        Return Increment(offsets, lengths, index + 1)
      Else
        offsets(index) += 1
        Return True
      End If
    End Function
#End Region

#Region "Menu Items"

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As ToolStripDropDown)
      Dim item1 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "整体(&H)", AddressOf Menu_HolisticClicked, True, m_mode = CrossMode.Holistic)
      Dim item2 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "对角(&D)", AddressOf Menu_DiagonalClicked, True, m_mode = CrossMode.Diagonal)
      Dim item3 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "重合(&C)", AddressOf Menu_CoincidentClicked, True, m_mode = CrossMode.Coincident)

      Dim item4 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "下三角(&L)", AddressOf Menu_TriangleLowerClicked, True, m_mode = CrossMode.LowerTriangle)
      Dim item5 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "(严格)下三角(&L)", AddressOf Menu_TriangleLowerStrictClicked, True, m_mode = CrossMode.LowerTriangleStrict)

      Dim item6 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "上三角(&U)", AddressOf Menu_TriangleUpperClicked, True, m_mode = CrossMode.UpperTriangle)
      Dim item7 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "(严格)上三角(&U)", AddressOf Menu_TriangleUpperStrictClicked, True, m_mode = CrossMode.UpperTriangleStrict)

      item1.ToolTipText = "创建全部可能的组合。" & Environment.NewLine & "这反映了全部事物的基本互联性。"
      item2.ToolTipText = "不创建项索引全部相同的组合。"
      item3.ToolTipText = "不创建项索引相同的组合。"
      item4.ToolTipText = "只在下三角矩阵中创建组合。"
      item5.ToolTipText = "只在严格下三角矩阵中创建组合。"
      item6.ToolTipText = "只在上三角矩阵中创建组合。"
      item7.ToolTipText = "只在严格上三角矩阵中创建组合。"
    End Sub

    Private Sub Menu_HolisticClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.Holistic Then
        RecordUndoEvent("整体")
        m_mode = CrossMode.Holistic
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_DiagonalClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.Diagonal Then
        RecordUndoEvent("对角")
        m_mode = CrossMode.Diagonal
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_CoincidentClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.Coincident Then
        RecordUndoEvent("重合")
        m_mode = CrossMode.Coincident
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_TriangleLowerClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.LowerTriangle Then
        RecordUndoEvent("下三角")
        m_mode = CrossMode.LowerTriangle
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_TriangleLowerStrictClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.LowerTriangleStrict Then
        RecordUndoEvent("严格下三角")
        m_mode = CrossMode.LowerTriangleStrict
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_TriangleUpperClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.UpperTriangle Then
        RecordUndoEvent("上三角")
        m_mode = CrossMode.UpperTriangle
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_TriangleUpperStrictClicked(ByVal sender As Object, ByVal e As EventArgs)
      If m_mode <> CrossMode.UpperTriangleStrict Then
        RecordUndoEvent("严格上三角")
        m_mode = CrossMode.UpperTriangleStrict
        ExpireSolution(True)
      End If
    End Sub
#End Region

#Region "(De)serialization"
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetInt32("CrossMode", CInt(m_mode))
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' 1 is Holistic, the field's initial mode, and is kept when the key cannot be read.
      Dim mode As Integer = 1
      reader.TryGetInt32("CrossMode", mode)
      m_mode = CType(mode, CrossMode)
      Return MyBase.Read(reader)
    End Function
#End Region
  End Class
End Namespace
