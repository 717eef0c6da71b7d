' Four Grasshopper components that build or reorder lists: a labelled text sequence drawn from a
' character pool, two seeded random-number generators, and a seeded jitter that shuffles a list
' locally. Each reads its inputs in SolveInstance and writes one output list per solve. When an
' input is missing or the count is non-positive, each returns quietly without raising an error.
' Both random components swap their icon when the prudery setting changes: the settings event
' clears the cached icon and schedules a canvas redraw. Component_Random keeps its integer mode as
' a stored component value, toggled from the context menu and read once per solve.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
Public Class Component_CharSequence : Inherits GH_Component
  Implements IGH_InitCodeAware

  Public Sub New()
    MyBase.New("字符序列", "CharSeq", "创建一个文本字符序列。", "集合", "序列")
  End Sub

  Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
    ' Init code goes to input 0, so it sets the element count, not the pool or the mask.
    AssignInitCodeToInputParameter(0, code)
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddIntegerParameter("总数", "C", "此序列的元素数", GH_ParamAccess.item, 10)
    pManager.AddTextParameter("字符池", "P", "可用于序列的字符池", GH_ParamAccess.item, "ABCDEFGHIJKLMNOPQRSTUVWXYZ")
    pManager.AddTextParameter("格式", "F", "(可选)格式化掩码", GH_ParamAccess.item, "{0}")
    ' Only the mask is optional; when it is missing, SolveInstance falls back to "{0}".
    pManager.Param(2).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddTextParameter("序列", "S", "字符标签的序列", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

    Dim count As Integer = 0
    Dim pool As String = Nothing
    Dim mask As String = Nothing

    If Not DA.GetData(0, count) Then Return
    If Not DA.GetData(1, pool) Then Return
    ' The return value is ignored on purpose: a missing mask leaves mask as Nothing, and the next
    ' check replaces it with "{0}".
    DA.GetData(2, mask)

    ' A zero or negative count, or an empty pool, ends the solve with no output and no runtime
    ' message.
    If count <= 0 OrElse String.IsNullOrEmpty(pool) Then Return
    If String.IsNullOrEmpty(mask) Then mask = "{0}"

    Dim stringPattern As New GH_StringPattern(pool, 100)
    ' The mask is set before Reset and before the first Next call, so every solve starts the label
    ' sequence afresh with the current mask.
    stringPattern.FormatMask = mask
    stringPattern.Reset()

    Dim values As New List(Of GH_String)
    ' The loop runs count times, one Next call each, so a count of 3 gives three consecutive
    ' labels from the pattern, each wrapped as a GH_String.
    For i As Integer = 1 To count
      Dim v As New GH_String(stringPattern.Next())
      values.Add(v)
    Next

    DA.SetDataList(0, values)
  End Sub
  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      Return My.Resources.Sequence_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{01640871-69EA-40ac-9380-4660D6D28BD2}")
    End Get
  End Property
End Class


''' <summary>
''' Hidden from the toolbar. It differs from Component_Random by taking the integer flag as a fourth
''' input and by always outputting GH_Number values, even after rounding.
''' </summary>
Public Class Component_Random_OBSOLETE : Inherits GH_Component
  Implements Grasshopper.Kernel.IGH_InitCodeAware

  Public Sub New()
    MyBase.New("随机", "随机", "生成一个伪随机数值列表。", "集合", "序列")
    ' Subscribes to the global prudery setting so that PruderyLevelChanged can refresh the icon.
    AddHandler Grasshopper.CentralSettings.PruderyLevelChanged, AddressOf PruderyLevelChanged
  End Sub


  Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
    ' Init code goes to input 1, the number of values.
    AssignInitCodeToInputParameter(1, code)
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddIntervalParameter("范围", "R", "随机数字范围的区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0, 1))
    pManager.AddIntegerParameter("数值", "N", "随机值数", GH_ParamAccess.item, 1)
    pManager.AddIntegerParameter("种子", "S", "随机引擎的种子", GH_ParamAccess.item, 2)
    pManager.AddBooleanParameter("Integers", "I", "Limit to integers only", GH_ParamAccess.item, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddNumberParameter("范围", "R", "Range of random numbers", GH_ParamAccess.list)
  End Sub


  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

    Dim range As Rhino.Geometry.Interval
    Dim count, seed As Integer
    Dim integerOnly As Boolean
    If Not DA.GetData(0, range) Then Return
    If Not DA.GetData(1, count) Then Return
    If Not DA.GetData(2, seed) Then Return
    If Not DA.GetData(3, integerOnly) Then Return

    ' An invalid interval or a non-positive count gives no output.
    If Not range.IsValid Then Return
    If count <= 0 Then Return

    ' A reversed interval is flipped so that T0 is the lower bound and Length is non-negative; for
    ' example, (5,1) becomes (1,5).
    range.MakeIncreasing()
    Dim values As New List(Of GH_Number)
    ' System.Random is deterministic for a given seed, so the same seed gives the same list on
    ' every solve.
    Dim generator As New Random(seed)
    For i As Integer = 1 To count
      ' NextDouble's [0,1) is mapped onto the interval. With range (2,6) and a draw of 0.25, the
      ' number is 2 + 0.25*4 = 3.
      Dim number As Double = range.T0 + (generator.NextDouble * range.Length)
      ' Convert.ToInt32 rounds to the nearest integer, with ties going to even, so 2.5 becomes 2
      ' and 3.5 becomes 4. The result is stored back as a Double.
      If integerOnly Then number = Convert.ToInt32(number)
      values.Add(New GH_Number(number))
    Next
    DA.SetDataList(0, values)
  End Sub

  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      ' Prudery levels 0 through 2 get the normal icon; any higher level gets the alternate icon.
      Select Case CInt(Grasshopper.CentralSettings.PruderyLevel)
        Case 0 To 2
          Return My.Resources.Random_24x24
        Case Else
          Return My.Resources.Random_Safe__24x24
      End Select
    End Get
  End Property


  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{B7E4E0EF-A01D-48c4-93BE-2A12D4417E22}")
    End Get
  End Property

  Protected Overrides ReadOnly Property HelpDescription() As String
    Get
      Return Me.Description & "数值序列是唯一的,但相对于每个种子值是固定的。若不喜欢随机分布,请尝试不同的种子值。"
    End Get
  End Property


  ''' <summary>
  ''' Drops the cached icon so that Icon is read again, expires the layout if attributes exist, and
  ''' asks the active canvas (if any) to schedule a redraw.
  ''' </summary>
  Private Sub PruderyLevelChanged()
    DestroyIconCache()
    If Attributes IsNot Nothing Then
      Attributes.ExpireLayout()
    End If

    If Grasshopper.Instances.ActiveCanvas IsNot Nothing Then
      Grasshopper.Instances.ActiveCanvas.ScheduleRegen(50)
    End If

  End Sub
End Class

#Region "GH_Random"

Public Class Component_Random : Inherits GH_Component
  Implements Grasshopper.Kernel.IGH_InitCodeAware

  ''' <summary>
  ''' A copy of the stored "Integers" value, taken at iteration 0, so that every iteration of one
  ''' solve uses the same mode.
  ''' </summary>
  Private m_integerCache As Boolean

  Public Sub New()
    MyBase.New("随机", "随机", "生成一个伪随机数值列表。", "集合", "序列")
    AddHandler Grasshopper.CentralSettings.PruderyLevelChanged, AddressOf PruderyLevelChanged
  End Sub


  Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
    ' Init code goes to input 1, the number of values.
    AssignInitCodeToInputParameter(1, code)
  End Sub

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      Select Case CInt(Grasshopper.CentralSettings.PruderyLevel)
        Case 0 To 2
          Return My.Resources.Random_24x24
        Case Else
          Return My.Resources.Random_Safe__24x24
      End Select
    End Get
  End Property
  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property


  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{2AB17F9A-D852-4405-80E1-938C5E57E78D}")
    End Get
  End Property

  Protected Overrides ReadOnly Property HelpDescription() As String
    Get
      Return Me.Description & "数值序列是唯一的,但相对于每个种子值是固定的。若不喜欢随机分布,请尝试不同的种子值。"
    End Get
  End Property


  Private Sub PruderyLevelChanged()
    DestroyIconCache()
    If Attributes IsNot Nothing Then
      Attributes.ExpireLayout()
    End If

    If Grasshopper.Instances.ActiveCanvas IsNot Nothing Then
      Grasshopper.Instances.ActiveCanvas.ScheduleRegen(50)
    End If

  End Sub
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddIntervalParameter("范围", "R", "随机数字范围的区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0, 1))
    pManager.AddIntegerParameter("数值", "N", "随机值数", GH_ParamAccess.item, 1)
    pManager.AddIntegerParameter("种子", "S", "随机引擎的种子", GH_ParamAccess.item, 2)

  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)

    ' The output is generic because its items are GH_Integer or GH_Number depending on the integer
    ' mode.
    pManager.AddGenericParameter("随机", "R", "随机数值", GH_ParamAccess.list)
  End Sub


  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

    ' The stored flag is read only on the first iteration; later iterations of the same solve
    ' reuse m_integerCache.
    If DA.Iteration = 0 Then m_integerCache = GetValue("Integers", False)

    Dim range As Rhino.Geometry.Interval
    Dim count, seed As Integer
    If Not DA.GetData(0, range) Then Return
    If Not DA.GetData(1, count) Then Return
    If Not DA.GetData(2, seed) Then Return


    If Not range.IsValid Then Return
    If count <= 0 Then Return

    range.MakeIncreasing()
    Dim values As New List(Of IGH_Goo)
    Dim generator As New Random(seed)
    For i As Integer = 1 To count
      ' Same mapping as the hidden variant: with range (0,10) and a draw of 0.37, the number is
      ' 3.7.
      Dim number As Double = range.T0 + (generator.NextDouble * range.Length)
      Dim num As IGH_Goo = Nothing
      ' In integer mode, 3.7 becomes GH_Integer 4 after Convert.ToInt32 rounding (nearest, ties to
      ' even). Otherwise the unrounded double is kept as a GH_Number.
      If m_integerCache Then
        num = New GH_Integer(Convert.ToInt32(number))
      Else
        num = New GH_Number(number)
      End If
      values.Add(num)
    Next
    DA.SetDataList(0, values)
  End Sub

  Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
    ' The menu item shows as checked when the stored "Integers" value is true.
    GH_Component.Menu_AppendItem(menu, "整数值(&I)", New EventHandler(AddressOf Menu_IntegersClicked), True, GetValue("Integers", False)).ToolTipText = "勾选后,只输出整数"
  End Sub
  ''' <summary>
  ''' The undo event is recorded before the value flips, so the toggle can be undone.
  ''' ExpireSolution(True) then recomputes the component with the new mode.
  ''' </summary>
  Private Sub Menu_IntegersClicked(sender As Object, e As EventArgs)
    RecordUndoEvent("随机整数")
    SetValue("Integers", Not GetValue("Integers", False))
    ExpireSolution(True)
  End Sub
  ''' <summary>
  ''' Runs when stored values change. It shows "整数" as the component message in integer mode and
  ''' clears the message otherwise.
  ''' </summary>
  Protected Overrides Sub ValuesChanged()
    If GetValue("Integers", False) Then
      Message = "整数"
    Else
      Message = vbNullString
    End If
  End Sub
End Class
#End Region

#Region "Component_Jitter"
''' <summary>
''' Reorders a list by giving each item a random integer sort key drawn from a window around its own
''' index. A small jitter therefore keeps items near their original place.
''' </summary>
Public Class Component_Jitter : Inherits GH_Component

  Public Sub New()
    MyBase.New("抖动", "抖动", "随机打乱一列值。", "集合", "序列")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddGenericParameter("列表", "L", "要抖动的值", GH_ParamAccess.list)
    pManager.AddNumberParameter("抖动", "J", "抖动强度。(0.0=不抖动,1.0=完全抖动)", GH_ParamAccess.item, 1.0)
    pManager.AddIntegerParameter("种子", "S", "抖动引擎的种子", GH_ParamAccess.item, 2)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddGenericParameter("值", "V", "已抖动的值", GH_ParamAccess.list)
    pManager.AddIntegerParameter("索引", "I", "已抖动项的索引映射", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

    Dim items As New List(Of IGH_Goo)
    Dim jitter As Double = 1.0
    Dim seed As Integer = 0
    If Not DA.GetDataList(0, items) Then Return
    If Not DA.GetData(1, jitter) Then Return
    If Not DA.GetData(2, seed) Then Return
    ' An empty list gives no output. A single item is passed through unchanged with the index map
    ' {0}.
    If items.Count = 0 Then Return

    If items.Count = 1 Then
      DA.SetDataList(0, items)
      DA.SetDataList(1, New GH_Integer() {New GH_Integer(0)})
      Return
    End If

    ' Jitter is clamped to [0,1], so X never exceeds the list length.
    jitter = Math.Min(jitter, 1.0)
    jitter = Math.Max(jitter, 0.0)

    Dim generator As New Random(seed)
    ' X is the half-width of the window, counted in items: a jitter of 0.5 on 10 items gives X =
    ' 5.
    Dim X As Double = (jitter * items.Count)
    Dim values As New List(Of Double)
    Dim originals As Integer() = New Integer(items.Count - 1) {}
    For i As Integer = 0 To items.Count - 1
      ' Example: with X = 5 and 10 items, item 2 gets head = max(-3,0) = 0 and tail = min(7,10) =
      ' 7, so its key lies in [0,7).
      Dim head As Integer = Convert.ToInt32(Math.Max(CType(i - X, Double), CType(0.0F, Double)))
      Dim tail As Integer = Convert.ToInt32(Math.Min(CType(i + X, Double), CType(items.Count, Double)))
      ' Random.Next excludes tail. When head equals tail, as with jitter 0, it returns head, so
      ' each key equals its index and the order is unchanged.
      Dim val As Double = generator.Next(head, tail)
      values.Add(val)
      ' originals starts as the identity map and is reordered along with the keys.
      originals(i) = i
    Next

    Dim outputs As IGH_Goo() = items.ToArray()
    ' Each sort gets its own copy of the keys, because Array.Sort reorders the key array together
    ' with the items. The same keys then drive both the index map and the values.
    Array.Sort(Of Double, Integer)(values.ToArray(), originals)
    Array.Sort(Of Double, IGH_Goo)(values.ToArray(), outputs)
    DA.SetDataList(0, outputs)
    ' Position k of the index output holds the original index of the item now at position k.
    DA.SetDataList(1, originals)
  End Sub
  Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      Return My.Resources.Jitter_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{F02A20F6-BB49-4e3d-B155-8ED5D3C6B000}")
    End Get
  End Property

  Protected Overrides ReadOnly Property HelpDescription() As String
    Get
      Return Me.Description & _
             "输入列表是基于随机噪声来重新排布。抖动是获得良好分配的随机集合的好方法。｛抖动｝参数设置随机噪声的半径。若抖动等于0.5，则允许每个项随机重新定位到整个集合一半的范围内。<BR><BR>" & vbCrLf & _
             "输入:<BR><BR>" & vbCrLf & _
             "列表={<i>A,B,C,D,E,F,G,H,I,J,K,L,M,N</i>}<BR><BR>" & vbCrLf & _
             "小抖动值:<BR><BR>" & vbCrLf & _
             "列表={<i>A,C,B,D,G,E,F,H,K,J,M,I,N,L</i>}<BR><BR>" & vbCrLf & _
             "大抖动值:<BR><BR>" & vbCrLf & _
             "列表={<i>D,M,K,E,A,L,H,J,B,N, C,F,G,I</i>}<BR><BR>"
    End Get
  End Property
End Class
#End Region
End Namespace
