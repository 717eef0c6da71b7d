' Builds a date from year, month and day numbers interpreted in a calendar the user picks from the
' context menu. The output is a DateTime, which represents that same day in Gregorian terms.
' LocalCalendar is the one piece of state, and it drives the menu checkmarks, the label under the
' component (UpdateMessage), the calendar object used by SolveInstance, and file storage. Picking
' a different menu item records an undo, changes LocalCalendar, refreshes the label and
' recomputes. Write and Read store the calendar as an integer under the key "Calendar".
Imports Grasshopper.Kernel

Namespace TimeComponents
Public Class Component_CreateDateExotic
    Inherits Grasshopper.Kernel.GH_Component

    Sub New()
        MyBase.New("构造异国日期", "DateEx", "使用特定日历构造日期", "数学", "时间")
        ' Gregorian is set first and UpdateMessage is called at once, so the label appears before
        ' the menu is ever used.
        Me.LocalCalendar = Calendar.Gregorian
        UpdateMessage()
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.ComposeDateCalendar_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            ' Combining the hidden flag with secondary keeps this component out of the tab's
            ' visible panels.
            Return GH_Exposure.secondary Or GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{E5FF52C5-40DF-4F43-AC3B-D2418D05AE32}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        ' None of the inputs has a default, so nothing is computed until year, month and day are
        ' all supplied.
        pManager.AddIntegerParameter("年", "Y", "年份数(必须在1到9999之间)", GH_ParamAccess.item)
        pManager.AddIntegerParameter("月", "M", "月份数(必须在1到12之间)", GH_ParamAccess.item)
        pManager.AddIntegerParameter("日", "D", "一个月内的日期数(必须在1到31之间)", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddTimeParameter("时间", "T", "以公历表示的日期的。", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim Y As Int32 = -1
        Dim M As Int32 = -1
        Dim D As Int32 = -1

        If Not DA.GetData(0, Y) Then Return
        If Not DA.GetData(1, M) Then Return
        If Not DA.GetData(2, D) Then Return

        Try
            ' This DateTime constructor reads the three numbers in the given calendar and throws
            ' if they are not valid in it. For example, with Taiwan selected, Y=100, M=1, D=1
            ' gives Gregorian 2011-01-01, because Taiwan year 1 is Gregorian 1912.
            Dim Result As DateTime = New DateTime(Y, M, D, Me.LocalCalendarInstance)
            Result = GH_Convert.CreatePureDate(Result)
            DA.SetData(0, Result)
        Catch ex As Exception
            ' No per-field checks are made here; any failure, including a year outside the chosen
            ' calendar's supported range, is reported as the exception text.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Write and Read store these members as integers, so their numeric values must not change or
    ''' saved files will reopen with a different calendar; 7 to 9 are not used.
    ''' </summary>
    Enum Calendar
        Gregorian = 0
        Julian = 1

        Hebrew = 2
        Persian = 3
        UmAlQura = 4
        ThaiBuddist = 5
        Hijri = 6

        ChineseLunisolar = 10
        Japanese = 11
        JapaneseLunisolar = 12

        Korean = 13
        KoreanLunisolar = 14

        Taiwan = 15
        TaiwanLunisolar = 16
    End Enum

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        ' Each item is drawn as checked when it matches the current calendar. All items share one
        ' handler, which tells them apart by the Tag values assigned below.
        Dim gregorian = GH_DocumentObject.Menu_AppendItem(menu, "公历(&G)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Gregorian)
        Dim julian = GH_DocumentObject.Menu_AppendItem(menu, "儒略历(&J)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Julian)


        Dim hebrew = GH_DocumentObject.Menu_AppendItem(menu, "希伯来历(&H)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Hebrew)
        Dim persian = GH_DocumentObject.Menu_AppendItem(menu, "波斯回历(&P)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Persian)
        Dim umalqura = GH_DocumentObject.Menu_AppendItem(menu, "沙特回历(&U)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.UmAlQura)
        Dim hijri = GH_DocumentObject.Menu_AppendItem(menu, "回历(&H)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Hijri)
        Dim thaibuddist = GH_DocumentObject.Menu_AppendItem(menu, "佛历(泰国)(&B)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.ThaiBuddist)


        Dim chinese = GH_DocumentObject.Menu_AppendItem(menu, "农历(&C)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.ChineseLunisolar)


        Dim japanese = GH_DocumentObject.Menu_AppendItem(menu, "和历(&J)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Japanese)
        Dim japaneseLunisolar = GH_DocumentObject.Menu_AppendItem(menu, "日本农历(&J)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.JapaneseLunisolar)

        Dim korean = GH_DocumentObject.Menu_AppendItem(menu, "朝鲜历(&K)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Korean)
        Dim koreanLunisolar = GH_DocumentObject.Menu_AppendItem(menu, "朝鲜农历(&K)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.KoreanLunisolar)

        Dim taiwan = GH_DocumentObject.Menu_AppendItem(menu, "民国历(&T)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.Taiwan)
        Dim taiwanLunisolar = GH_DocumentObject.Menu_AppendItem(menu, "民国农历(&T)", AddressOf Menu_CalendarClicked, True, Me.LocalCalendar = Calendar.TaiwanLunisolar)

        ' Menu_CalendarClicked only acts on items whose Tag holds a Calendar value, so every item
        ' needs its Tag set here.
        gregorian.Tag = Calendar.Gregorian
        julian.Tag = Calendar.Julian

        hebrew.Tag = Calendar.Hebrew
        persian.Tag = Calendar.Persian
        umalqura.Tag = Calendar.UmAlQura
        hijri.Tag = Calendar.Hijri
        thaibuddist.Tag = Calendar.ThaiBuddist

        chinese.Tag = Calendar.ChineseLunisolar

        japanese.Tag = Calendar.Japanese
        japaneseLunisolar.Tag = Calendar.JapaneseLunisolar

        korean.Tag = Calendar.Korean
        koreanLunisolar.Tag = Calendar.KoreanLunisolar

        taiwan.Tag = Calendar.Taiwan
        taiwanLunisolar.Tag = Calendar.TaiwanLunisolar

        gregorian.ToolTipText = "标准西方格里高利历。"

        julian.ToolTipText = "公元前45年定义的儒略历" & System.Environment.NewLine & "儒略历类似于公历, 但有一个不太准确的闰年算法。"

        hebrew.ToolTipText = "标准犹太日历。"
        persian.ToolTipText = "波斯改编的伊斯兰历。"
        umalqura.ToolTipText = "沙特改编的伊斯兰历。"
        hijri.ToolTipText = "标准伊斯兰历。"
        thaibuddist.ToolTipText = "标准的泰国(佛教)日历。与格里高利相同，但年份数不同。"

        chinese.ToolTipText = "标准的中国农历，年份取决于太阳，而月份和日期取决于月相计算。"

        japanese.ToolTipText = "标准和历(Wareki)。与格里高利历相同，但年份数不同。"
        japaneseLunisolar.ToolTipText = "标准的日本农历，但月份和日期由月相计算定义。"

        korean.ToolTipText = "标准的朝鲜历。与格里高利相同，但年份数不同。"
        koreanLunisolar.ToolTipText = "标准的朝鲜农历，但月份和日期由月相计算定义。"

        taiwan.ToolTipText = "标准民国历。与格里高利相同，但年份数不同。"
        taiwanLunisolar.ToolTipText = "标准民国农历，但月份和日期由月相计算定义。"


    End Sub

    Private Sub Menu_CalendarClicked(sender As Object, e As EventArgs)
        ' A sender that is not a menu item, or has no Calendar tag, is ignored without a message.
        Dim item As System.Windows.Forms.ToolStripMenuItem = TryCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If item Is Nothing Then Return
        If item.Tag Is Nothing Then Return
        If Not TypeOf item.Tag Is Calendar Then Return

        Dim cal As Calendar = DirectCast(item.Tag, Calendar)
        ' Choosing the calendar that is already selected does nothing. Otherwise the undo record
        ' is taken before the change, so undo restores the old calendar, and the label is
        ' refreshed before the recompute.
        If Me.LocalCalendar <> cal Then
            Me.RecordUndoEvent("历法更改")
            Me.LocalCalendar = cal
            UpdateMessage()
            Me.ExpireSolution(True)
        End If
    End Sub

    ''' <summary>
    ''' Sets the text shown under the component for the current calendar. Case Else covers integers
    ''' outside the enum, which CType in Read can produce from a file, and clears the label.
    ''' </summary>
    Private Sub UpdateMessage()
        Select Case Me.LocalCalendar
            Case Calendar.ChineseLunisolar
                Message = "农历"
            Case Calendar.JapaneseLunisolar
                Message = "日本农历"
            Case Calendar.KoreanLunisolar
                Message = "朝鲜农历"
            Case Calendar.TaiwanLunisolar
                Message = "民国农历"

            Case Calendar.Gregorian
                Message = "公历"
            Case Calendar.Julian
                Message = "儒略历"


            Case Calendar.Hebrew
                Message = "希伯来历"
            Case Calendar.Persian
                Message = "波斯回历"
            Case Calendar.UmAlQura
                Message = "沙特回历"

            Case Calendar.Japanese
                Message = "和历"
            Case Calendar.Hijri
                Message = "回历"
            Case Calendar.ThaiBuddist
                Message = "佛历"
            Case Calendar.Korean
                Message = "朝鲜历"
            Case Calendar.Taiwan
                Message = "民国历"
            Case Else
                Message = String.Empty
        End Select
    End Sub

    ''' <summary>
    ''' This is the only state that changes the output; it is saved by Write and restored by Read.
    ''' </summary>
    Public Property LocalCalendar As Calendar

    ''' <summary>
    ''' A new calendar object is created on each read. Values outside the enum fall back to
    ''' Gregorian, matching the empty label that UpdateMessage shows for them.
    ''' </summary>
    Public ReadOnly Property LocalCalendarInstance As System.Globalization.Calendar
        Get
            Select Case LocalCalendar
                Case Calendar.ChineseLunisolar : Return New System.Globalization.ChineseLunisolarCalendar
                Case Calendar.Gregorian : Return New System.Globalization.GregorianCalendar
                Case Calendar.Hebrew : Return New System.Globalization.HebrewCalendar
                Case Calendar.Hijri : Return New System.Globalization.HijriCalendar
                Case Calendar.Japanese : Return New System.Globalization.JapaneseCalendar
                Case Calendar.JapaneseLunisolar : Return New System.Globalization.JapaneseLunisolarCalendar
                Case Calendar.Julian : Return New System.Globalization.JulianCalendar
                Case Calendar.Korean : Return New System.Globalization.KoreanCalendar
                Case Calendar.KoreanLunisolar : Return New System.Globalization.KoreanLunisolarCalendar
                Case Calendar.Persian : Return New System.Globalization.PersianCalendar
                Case Calendar.Taiwan : Return New System.Globalization.TaiwanCalendar
                Case Calendar.TaiwanLunisolar : Return New System.Globalization.TaiwanLunisolarCalendar
                Case Calendar.ThaiBuddist : Return New System.Globalization.ThaiBuddhistCalendar
                Case Calendar.UmAlQura : Return New System.Globalization.UmAlQuraCalendar
                Case Else
                    Return New System.Globalization.GregorianCalendar
            End Select
        End Get
    End Property

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
        ' The calendar is written before the base state, under the key that Read looks up.
        writer.SetInt32("Calendar", CInt(Me.LocalCalendar))
        Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
        ' Gregorian is set first, so if reading "Calendar" throws, the exception is swallowed and
        ' the component loads as Gregorian instead of failing.
        Me.LocalCalendar = Calendar.Gregorian
        Try
            Me.LocalCalendar = CType(reader.GetInt32("Calendar"), Calendar)
        Catch ex As Exception

        End Try
        ' The label is refreshed after loading so it matches the restored calendar rather than the
        ' one set by the constructor.
        Me.UpdateMessage()
        Return MyBase.Read(reader)
    End Function
End Class


End Namespace
