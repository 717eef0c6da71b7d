' Builds, splits and interpolates DateTime values as Grasshopper components that share the
' "数学"/"时间" category. Each component reads its inputs in SolveInstance and exits early, with no
' output, when any read fails. Time values are built from tick counts: hours, minutes, seconds and
' days are scaled to DateTime ticks (10,000,000 per second) and summed. The interpolation and
' range components first ask GH_Convert.GetTimeKind how A and B are classified. They shift both
' tick counts by the same amount for that kind, and for the Time kind they wrap the results with
' CreatePureTime.
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace TimeComponents
  Public Class Component_CreateTime : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("构造时间", "时间", "构造一个时间实例", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.ComposeTime_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{595ADED2-8916-402D-87A3-A825244BBE3D}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      ' The hour and minute defaults come from DateTime.Now when the inputs are registered, so a
      ' new component starts at the current hour and minute with 0 seconds.
      pManager.AddIntegerParameter("时", "H", "小时数", GH_ParamAccess.item, DateTime.Now.Hour)
      pManager.AddIntegerParameter("分", "M", "分钟数", GH_ParamAccess.item, DateTime.Now.Minute)
      pManager.AddIntegerParameter("秒", "S", "秒钟数", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddTimeParameter("时间", "T", "构造的时间", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Operation"
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim H As Integer = -1
      Dim M As Integer = -1
      Dim S As Integer = -1
      ' AndAlso stops at the first input that cannot be read, so later inputs are not read and no
      ' output is set.
      If (DA.GetData(0, H) AndAlso DA.GetData(1, M) AndAlso DA.GetData(2, S)) = False Then Exit Sub

      ' Each part is widened to Long before scaling, with ticks per hour, per minute and per
      ' second as the factors. For example, H=1, M=-30, S=0 gives 36,000,000,000 - 18,000,000,000
      ' = 18,000,000,000, which passes. H=0, M=-1 gives -600,000,000 and is rejected.
      Dim ns As Long = (36000000000L * H) + (600000000L * M) + (10000000L * S)
      ' Parts may be negative or beyond their usual range; only the combined total is checked, and
      ' a negative total sets no output.
      If ns < 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "时分秒的全局数值必须添加到一个正的时间") : Exit Sub

      Dim tm As DateTime = GH_Convert.CreatePureTime(H, M, S)
      DA.SetData(0, tm)
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
      MyBase.AppendAdditionalComponentMenuItems(menu)

      ' The menu item is enabled only if none of the inputs has a wired source. A wired source
      ' would override the persistent values that Menu_NowClicked writes.
      Dim bEnable As Boolean = True
      For Each param In Params.Input
        If param.SourceCount > 0 Then
          bEnable = False
          Exit For
        End If
      Next

      Dim item As ToolStripMenuItem = Menu_AppendItem(menu, "设为当前时间(&S)", AddressOf Menu_NowClicked, bEnable)
      If bEnable Then
        item.ToolTipText = "将当前时间设为输入值"
      Else
        item.ToolTipText = "此功能仅于输入端未连入任何其他东西时有效"
      End If

    End Sub
    ''' <summary>
    ''' Overwrites the persistent value of all three inputs with the current hour, minute and
    ''' second, then triggers a new solution. It casts each input to Param_Integer, which matches
    ''' the registration order in RegisterInputParams.
    ''' </summary>
    Private Sub Menu_NowClicked(sender As Object, e As EventArgs)
      ' The undo record is taken before any persistent data changes, so undo restores the previous
      ' inputs.
      RecordUndoEvent("设为当前时间(&S)")

      ' DateTime.Now is read once, so the hour, minute and second all come from the same moment
      ' and cannot straddle a minute or hour boundary.
      Dim dt As DateTime = DateTime.Now
      DirectCast(Params.Input(0), Param_Integer).PersistentData.Clear()
      DirectCast(Params.Input(1), Param_Integer).PersistentData.Clear()
      DirectCast(Params.Input(2), Param_Integer).PersistentData.Clear()

      DirectCast(Params.Input(0), Param_Integer).PersistentData.Append(New GH_Integer(dt.Hour))
      DirectCast(Params.Input(1), Param_Integer).PersistentData.Append(New GH_Integer(dt.Minute))
      DirectCast(Params.Input(2), Param_Integer).PersistentData.Append(New GH_Integer(dt.Second))

      ' The inputs are expired without recomputing, then the component is expired with recompute
      ' True, so a single new solution runs with all three new values.
      Params.Input(0).ExpireSolution(False)
      Params.Input(1).ExpireSolution(False)
      Params.Input(2).ExpireSolution(False)
      Me.ExpireSolution(True)
    End Sub
#End Region
  End Class
  Public Class Component_CreateSmoothTime : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("构造平滑时间", "SmTime", "从平滑电池构造时间实例", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CreateTimeSmooth_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{F151B0B9-CEF8-4809-96FC-9B14F1C3A7B9}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddNumberParameter("日", "D", "日期数", GH_ParamAccess.item, 0)
      pManager.AddNumberParameter("小时", "H", "小时数", GH_ParamAccess.item, 0)
      pManager.AddNumberParameter("分钟", "M", "分钟数", GH_ParamAccess.item, 0)
      pManager.AddNumberParameter("秒钟", "S", "秒钟数", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddTimeParameter("时间", "T", "构造的时间", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Operation"
    ''' <summary>
    ''' Unlike Component_CreateTime, the inputs are Doubles, so fractional parts carry down. For
    ''' example, H=1.5 adds 54,000,000,000 ticks, the same as 1 hour 30 minutes.
    ''' </summary>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim D As Double = 0.0
      Dim H As Double = 0.0
      Dim M As Double = 0.0
      Dim S As Double = 0.0
      If (DA.GetData(0, D) AndAlso DA.GetData(1, H) AndAlso DA.GetData(2, M) AndAlso DA.GetData(3, S)) = False Then Exit Sub

      ' The total counts from tick 0 of DateTime, so D is a day count from that origin and not a
      ' date.
      Dim ts As Long = 0
      ' Each term is rounded to Long on its own before summing. CLng throws OverflowException if a
      ' product is beyond the Long range.
      ts += CLng(864000000000.0 * D)
      ts += CLng(36000000000.0 * H)
      ts += CLng(600000000.0 * M)
      ts += CLng(10000000.0 * S)

      If ts < 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "时间可能不是正的")
        Exit Sub
      End If

      ' A total above DateTime.MaxValue.Ticks makes the DateTime constructor throw
      ' ArgumentOutOfRangeException. Only negative totals are caught above.
      Dim dt As New DateTime(ts)
      DA.SetData(0, GH_Convert.CreatePureTime(dt))
    End Sub
#End Region
  End Class
  Public Class Component_DeconstructDate : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("解构日期", "DDate", "将日期解构成年、月、日、小时、分钟和秒钟。", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.DecomposeDate_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D5E28DF8-495B-4892-BCA8-60748743D955}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddTimeParameter("日期", "D", "日期和时间数据", GH_ParamAccess.item, DateTime.Now)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddIntegerParameter("年", "Y", "年份数", GH_ParamAccess.item)
      pManager.AddIntegerParameter("月", "M", "月份数", GH_ParamAccess.item)
      pManager.AddIntegerParameter("日", "D", "一月中的日期数", GH_ParamAccess.item)
      pManager.AddIntegerParameter("时", "h", "一日中的小时数", GH_ParamAccess.item)
      pManager.AddIntegerParameter("分", "m", "一小时中的分钟数", GH_ParamAccess.item)
      pManager.AddIntegerParameter("秒", "s", "一分钟中的秒钟数", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Operation"
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      ' MaxValue serves as a marker that no value was read. An input that really equals
      ' DateTime.MaxValue is also treated this way and produces no outputs.
      Dim T As New DateTime(DateTime.MaxValue.Ticks)
      If DA.GetData(0, T) = False Then Exit Sub
      If T = DateTime.MaxValue Then Exit Sub

      ' The outputs are set in the same order they were registered, from year down to second.
      ' Milliseconds and smaller parts are not output.
      DA.SetData(0, T.Year)
      DA.SetData(1, T.Month)
      DA.SetData(2, T.Day)
      DA.SetData(3, T.Hour)
      DA.SetData(4, T.Minute)
      DA.SetData(5, T.Second)
    End Sub
#End Region
  End Class
  Public Class Component_CombineDateTime : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("结合日期与时间", "CDate", "将纯粹的日期和纯粹的时间结合成一个日期", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CombineDateTime_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{31534405-6573-4BE6-8BF8-262E55847A3A}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddTimeParameter("日期", "D", "日期部分", GH_ParamAccess.item)
      pManager.AddTimeParameter("时间", "T", "时间部分", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddTimeParameter("结果", "R", "产生的日期与时间的组合。", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Operation"
    ''' <summary>
    ''' Neither input has a default, so the component produces nothing until both a date and a time
    ''' arrive.
    ''' </summary>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim D, T As DateTime
      If DA.GetData(0, D) = False Then Exit Sub
      If DA.GetData(1, T) = False Then Exit Sub

      ' Only the calendar day is taken from D, and the clock time down to milliseconds is taken
      ' from T. Any ticks in T below one millisecond are dropped. The result is built without a
      ' DateTimeKind, so it is Unspecified.
      Dim R As New DateTime(D.Year, D.Month, D.Day, T.Hour, T.Minute, T.Second, T.Millisecond)
      DA.SetData(0, R)
    End Sub
#End Region
  End Class
  Public Class Component_InterpolateDate : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("插值日期", "IntDate", "在两个日期或时间之间进行插值。", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.InterpolateTime_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{4083802B-3DD9-4B13-9756-BF5441213E70}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddTimeParameter("日期A", "A", "第一个日期", GH_ParamAccess.item)
      pManager.AddTimeParameter("日期B", "B", "第二个日期", GH_ParamAccess.item)
      pManager.AddNumberParameter("插值", "t", "插值系数", GH_ParamAccess.item, 0.0)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddTimeParameter("日期", "D", "已插值的日期与时间", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Operation"
    ''' <summary>
    ''' t is not clamped, so values outside 0 to 1 extrapolate beyond A or B. If the result passes
    ''' the DateTime limits, the constructor throws.
    ''' </summary>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim A, B As DateTime
      Dim t As Double = 0.0
      If DA.GetData(0, A) = False Then Exit Sub
      If DA.GetData(1, B) = False Then Exit Sub
      If DA.GetData(2, t) = False Then Exit Sub

      Dim tA As Long = A.Ticks
      Dim tB As Long = B.Ticks
      Dim gh_tt As GH_TimeKind = GH_Convert.GetTimeKind(A, B)
      ' Both endpoints get the same shift, so the span tB - tA stays the same. Kinds with no
      ' matching Case pass through unshifted, because there is no Case Else.
      Select Case gh_tt
        Case GH_TimeKind.Neither
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "插值要求A和B都是纯粹的时间")
          Exit Sub
        Case GH_TimeKind.Time : tA -= 2 : tB -= 2
        Case GH_TimeKind.Date : tA -= 1 : tB -= 1
      End Select

      ' This is linear interpolation on ticks. For example, tA=100, tB=300 and t=0.25 give 100 +
      ' 0.25*200 = 150. The Double result is rounded by CLng.
      Dim tC As Long = CLng(tA + (t * (tB - tA)))
      Dim C As New DateTime(tC)

      ' For the Time kind, the result is wrapped with CreatePureTime. For every other kind, the
      ' raw DateTime is output.
      If gh_tt = GH_TimeKind.Time Then
        DA.SetData(0, GH_Convert.CreatePureTime(C))
      Else
        DA.SetData(0, C)
      End If
    End Sub
#End Region
  End Class
  Public Class Component_DateRange : Inherits GH_Component
#Region "Informations"
    Public Sub New()
      MyBase.New("日期范围", "RDate", "创建一系列连续的日期或时间", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.DateRange_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{38A4E722-AD5A-4229-A170-E27AE1345538}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddTimeParameter("时间A", "A", "第一个时间", GH_ParamAccess.item)
      pManager.AddTimeParameter("时间B", "B", "第二个时间", GH_ParamAccess.item)
      pManager.AddIntegerParameter("总数", "N", "在A和B之间要创建的时间数", GH_ParamAccess.item, 10)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddTimeParameter("范围", "R", "A和B之间的时间范围", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Operation"
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim A, B As DateTime
      Dim N As Integer = 0
      If DA.GetData(0, A) = False Then Exit Sub
      If DA.GetData(1, B) = False Then Exit Sub
      If DA.GetData(2, N) = False Then Exit Sub

      ' A count below 2 posts an error but does not stop the component. N is raised to 2, so A and
      ' B are still output as a two-item list.
      If N < 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须至少为2")
        N = 2
      End If
      ' After this line, N is the number of intervals, and the loop from 0 to N inclusive yields
      ' the requested count. For example, a count of 5 gives N=4 and the factors 0, 0.25, 0.5,
      ' 0.75 and 1.
      N -= 1

      Dim tA As Long = A.Ticks
      Dim tB As Long = B.Ticks
      Dim gh_tt As GH_TimeKind = GH_Convert.GetTimeKind(A, B)
      Select Case gh_tt
        Case GH_TimeKind.Neither
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "插值要求A和B都是纯粹的时间")
          Exit Sub
        Case GH_TimeKind.Time : tA -= 2 : tB -= 2
        Case GH_TimeKind.Date : tA -= 1 : tB -= 1
      End Select

      Dim R As New List(Of DateTime)
      For i As Integer = 0 To N
        ' The endpoints are added straight from tA and tB instead of being computed. This stops
        ' rounding in the Double product from moving the first or last item.
        If i = 0 Then
          R.Add(New DateTime(tA))
        ElseIf i = N Then
          R.Add(New DateTime(tB))
        Else
          Dim fct As Double = CDbl(i) / CDbl(N)
          ' Each interior point is rounded to Long on its own, so gaps between neighbours can
          ' differ by a tick when the span does not divide evenly.
          Dim tC As Long = tA + CLng(fct * (tB - tA))
          R.Add(New DateTime(tC))
        End If
      Next i
      ' The pure-time wrap runs as a separate pass over the finished list, so all items, endpoints
      ' included, are converted the same way.
      If gh_tt = GH_TimeKind.Time Then
        For i As Integer = 0 To R.Count - 1
          R(i) = GH_Convert.CreatePureTime(R(i))
        Next i
      End If

      DA.SetDataList(0, R)
    End Sub
#End Region
  End Class
End Namespace
