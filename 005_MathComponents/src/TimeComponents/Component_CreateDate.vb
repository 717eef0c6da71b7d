' Builds a date-and-time value from six integer inputs: year, month, day, hour, minute and second.
' SolveInstance reads all six and hands them to the DateTime constructor. If that constructor
' fails, it checks the fields in a fixed order and reports the first rule that is broken, with the
' exception text as a last resort. The context menu adds two items that write the current date or
' the current time into the persistent data of the first three or the last three inputs. Each item
' is enabled only while none of its inputs is wired to a source.
Imports Grasshopper.Kernel

Namespace TimeComponents
Public Class Component_CreateDate
    Inherits Grasshopper.Kernel.GH_Component

    Sub New()
        MyBase.New("构造日期", "日期", "构造日期和时间实例。", "数学", "时间")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.ComposeDate_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            ' Grasshopper identifies this component in saved documents by this fixed GUID, so
            ' changing it stops existing files from finding the component.
            Return New Guid("{0C2F0932-5DDC-4ECE-BD84-A3A059D3DF7A}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        ' Date.Now is read when the inputs are registered, so the default date is the day the
        ' component was created, not the day it is solved; the time defaults to 12:00:00.
        pManager.AddIntegerParameter("年", "Y", "年份数(必须在1到9999之间)", GH_ParamAccess.item, Date.Now.Year)
        pManager.AddIntegerParameter("月", "M", "月份数(必须在1到12之间)", GH_ParamAccess.item, Date.Now.Month)
        pManager.AddIntegerParameter("日", "D", "一个月内的日期数(必须在1到31之间)", GH_ParamAccess.item, Date.Now.Day)
        pManager.AddIntegerParameter("时", "h", "一天内的小时数(必须介于0到23之间)", GH_ParamAccess.item, 12)
        pManager.AddIntegerParameter("分", "m", "一小时内的分钟数(必须在0到59之间)", GH_ParamAccess.item, 0)
        pManager.AddIntegerParameter("秒", "s", "一分钟内的秒钟数(必须在0到59之间)", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddTimeParameter("日期", "D", "日期和时间数据", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        ' The -1 values are only placeholders; each is overwritten by a successful GetData.
        Dim Y As Int32 = -1
        Dim M As Int32 = -1
        Dim D As Int32 = -1
        Dim h As Int32 = -1
        Dim mi As Int32 = -1
        Dim s As Int32 = -1

        ' If any input yields no value, the method returns with no output and no message.
        If Not DA.GetData(0, Y) Then Return
        If Not DA.GetData(1, M) Then Return
        If Not DA.GetData(2, D) Then Return
        If Not DA.GetData(3, h) Then Return
        If Not DA.GetData(4, mi) Then Return
        If Not DA.GetData(5, s) Then Return


        Try
            ' The DateTime constructor throws for any impossible combination, for example
            ' 2023-02-29 or hour 24; the Catch turns that into a more specific message.
            Dim Result As DateTime = New DateTime(Y, M, D, h, mi, s)
            DA.SetData(0, Result)
        Catch ex As Exception
            ' The checks run from year down to second, and each one returns after a single
            ' message, so only the first broken field is reported (for example M=13 together with
            ' h=25 reports only the month).
            If Y < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "年份数(必须大于等于1")
                Return
            End If
            If Y > 9999 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "年份数(必须小于等于9999")
                Return
            End If

            If M < 1 OrElse M > 12 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "月份数必须在1到12之间")
                Return
            End If
            If D < 1 OrElse D > 31 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "日期数必须在1到31之间")
                Return
            End If
            If h < 0 OrElse h > 23 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "小时数必须在0到23之间")
                Return
            End If
            If mi < 0 OrElse mi > 59 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "分钟数必须在0到59之间")
                Return
            End If
            If s < 0 OrElse s > 59 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "秒钟数必须在0到59之间")
                Return
            End If

            ' A day of 31 is only reported for months that have fewer days; months 3, 5, 7, 8, 10
            ' and 12 fall through the empty case, and month 1 matches no case.
            If D = 31 Then
                Select Case M
                    Case 3, 5, 7, 8, 10, 12
                    Case 2
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "2月份没有31天")
                        Return
                    Case 4
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "4月份没有31天")
                        Return
                    Case 6
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "六月没有31天")
                        Return
                    Case 9
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "9月没有31天")
                        Return
                    Case 11
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "11月没有31天")
                        Return
                End Select
            End If

            If M = 2 AndAlso D = 30 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "2月没有30天")
                Return
            End If
            ' Example: Y=2023, M=2, D=29 reports "2023不是一个闰年". A leap year such as 2024 does not
            ' stop here and falls through to the exception message below.
            If M = 2 AndAlso D = 29 Then
                If Not DateTime.IsLeapYear(Y) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0}不是一个闰年。", Y))
                    Return
                End If
            End If

            ' Any failure that none of the checks above matched is reported as the constructor's
            ' own exception text.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
            Return
        End Try
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)

        ' In Grasshopper, persistent data is ignored while a parameter has wired sources, so the
        ' date item is disabled as soon as any of the year, month or day inputs is connected.
        Dim allow_date As Boolean = True
        For i As Integer = 0 To 2
            If Me.Params.Input(i).SourceCount > 0 Then
                allow_date = False
                Exit For
            End If
        Next

        Dim allow_time As Boolean = True
        For i As Integer = 3 To 5
            If Me.Params.Input(i).SourceCount > 0 Then
                allow_time = False
                Exit For
            End If
        Next

        ' The last argument of Menu_AppendItem sets whether the item is enabled; the tooltips
        ' below explain why an item is greyed out.
        Dim current_date = GH_DocumentObject.Menu_AppendItem(menu, "设为当前日期(&S)", AddressOf Menu_DateClicked, allow_date)
        Dim current_time = GH_DocumentObject.Menu_AppendItem(menu, "设为当前时间(&S)", AddressOf Menu_TimeClicked, allow_time)

        If allow_time Then
            current_time.ToolTipText = "将当前时间设为输入值(时，分，秒)"
        Else
            current_time.ToolTipText = "此功能仅于输入端未连入任何其他东西时有效"
        End If

        If allow_date Then
            current_date.ToolTipText = "将当前日期设为输入值(年，月，日)"
        Else
            current_date.ToolTipText = "此功能仅于输入端未连入任何其他东西时有效"
        End If
    End Sub

    Private Sub Menu_TimeClicked(sender As Object, e As EventArgs)
        ' The undo record is taken before the persistent data changes, so undo restores the
        ' previous hour, minute and second.
        Me.RecordUndoEvent("设为当前时间")

        Dim t = DateTime.Now

        ' Clearing first leaves each parameter holding exactly one value after the Append, instead
        ' of adding the new value to the old one.
        DirectCast(Params.Input(3), Parameters.Param_Integer).PersistentData.Clear()
        DirectCast(Params.Input(4), Parameters.Param_Integer).PersistentData.Clear()
        DirectCast(Params.Input(5), Parameters.Param_Integer).PersistentData.Clear()

        DirectCast(Params.Input(3), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(t.Hour))
        DirectCast(Params.Input(4), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(t.Minute))
        DirectCast(Params.Input(5), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(t.Second))

        ' The parameters are expired without recomputing; the single ExpireSolution(True) on the
        ' component afterwards triggers one new solution.
        Params.Input(3).ExpireSolution(False)
        Params.Input(4).ExpireSolution(False)
        Params.Input(5).ExpireSolution(False)

        Me.ExpireSolution(True)

    End Sub

    Private Sub Menu_DateClicked(sender As Object, e As EventArgs)
        ' Mirrors Menu_TimeClicked for inputs 0 to 2, using year, month and day from one
        ' DateTime.Now reading, so the three values stay consistent with each other.
        Me.RecordUndoEvent("设为当前日期")

        Dim d = DateTime.Now

        DirectCast(Params.Input(0), Parameters.Param_Integer).PersistentData.Clear()
        DirectCast(Params.Input(1), Parameters.Param_Integer).PersistentData.Clear()
        DirectCast(Params.Input(2), Parameters.Param_Integer).PersistentData.Clear()

        DirectCast(Params.Input(0), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(d.Year))
        DirectCast(Params.Input(1), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(d.Month))
        DirectCast(Params.Input(2), Parameters.Param_Integer).PersistentData.Append(New Types.GH_Integer(d.Day))

        Params.Input(0).ExpireSolution(False)
        Params.Input(1).ExpireSolution(False)
        Params.Input(2).ExpireSolution(False)

        Me.ExpireSolution(True)
    End Sub


End Class
End Namespace
