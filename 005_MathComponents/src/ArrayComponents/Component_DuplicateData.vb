' Repeats a list N times in one of two orders. With O true, the whole list is appended N times
' (A,B,C,A,B,C); with O false, each item is repeated N times before the next one (A,A,B,B,C,C). A
' negative N gives a warning, and N = 0 or an empty list produces no output. The icon depends on
' the global prudery level, so the constructor subscribes to that setting's change event and the
' handler rebuilds the icon and redraws the canvas. An init code typed when placing the component
' goes to the count input N.
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
  Public Class Component_DuplicateData
    Inherits GH_Component
    Implements IGH_InitCodeAware
    Public Sub New()
      MyBase.New("复制数据", "Dup", "根据预定义的次数来复制数据。", "集合", "序列")
      AddHandler Grasshopper.CentralSettings.PruderyLevelChanged, AddressOf Me.PruderyLevelChanged
    End Sub

    ''' <summary>
    ''' Runs whenever the global prudery setting changes. It drops the cached icon so that Icon is
    ''' queried again, expires the attribute layout, and schedules a canvas redraw so the new image
    ''' appears.
    ''' </summary>
    Private Sub PruderyLevelChanged()
      MyBase.DestroyIconCache()
      If (Me.Attributes IsNot Nothing) Then
        Me.Attributes.ExpireLayout()
      End If
      If (Instances.ActiveCanvas IsNot Nothing) Then
        Instances.ActiveCanvas.ScheduleRegen(50)
      End If
    End Sub

    ''' <summary>
    ''' Input index 1 is the count N, so a number typed as init code becomes the copy count.
    ''' </summary>
    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
      MyBase.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("数据", "D", "要复制的数据", GH_ParamAccess.list)
      pManager.AddIntegerParameter("数值", "N", "复制数", GH_ParamAccess.item, 2)
      pManager.AddBooleanParameter("顺序", "O", "保持列表顺序", GH_ParamAccess.item, True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("数据", "D", "已复制的数据", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim count As Integer = 0
      Dim keepOrder As Boolean
      Dim data As List(Of IGH_Goo)
      Dim result As List(Of IGH_Goo)

      ' Inputs are read in the order N, O, D, and the first failed read ends the solve with no
      ' output set. N = 0 also ends quietly, with no output and no message.
      If DA.GetData(1, count) Then
        If (count < 0) Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "复制数必须是正数或零")
        ElseIf (count <> 0) Then		 '如果复制数不为0 则继续
          keepOrder = False
          If DA.GetData(2, keepOrder) Then
            data = New List(Of IGH_Goo)
            If DA.GetDataList(0, data) Then
              If (data.Count <> 0) Then
                '没有列表不行
                result = New List(Of IGH_Goo)
                ' Example with D = {A,B,C} and N = 2: looping over copies on the outside gives
                ' A,B,C,A,B,C, while the else branch nests the loops the other way and gives
                ' A,A,B,B,C,C. Either way the result holds D.Count * N entries, all pointing to
                ' the input goo objects.
                If keepOrder Then
                  For index As Integer = 1 To count					   '复制数
                    For Each current As IGH_Goo In data
                      result.Add(current)
                    Next
                  Next
                Else
                  For Each current2 As IGH_Goo In data
                    For index As Integer = 1 To count					   '复制数
                      result.Add(current2)
                    Next
                  Next
                End If
                DA.SetDataList(0, result)
              End If
            End If
          End If
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return (GH_Exposure.secondary Or GH_Exposure.obscure)
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        ' Prudery levels at or below Medium get the normal image; stricter levels get the
        ' alternative resource.
        If (Grasshopper.CentralSettings.PruderyLevel <= GH_PruderyFilter.Medium) Then
          Return My.Resources.Duplicate_24x24
        End If
        Return My.Resources.Duplicate_Safe_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{DD8134C0-109B-4012-92BE-51D843EDFFF7}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return MyBase.Description & "数据可以以两种方式被复制,要么将列表的拷贝追加到末尾,直到满足拷贝数,或者在移动到下一项之前,每个项目复制多次。<BR><BR>" & vbCrLf &
          "保留列表顺序的复制操作的示例。输入:<BR><BR>" & vbCrLf &
          "列表={<i>A,B,C</i>}<BR><BR>" & vbCrLf &
          "输出:<BR><BR>" & vbCrLf &
          "列表={<i>A,B,C,A,B,C,A,B,C</i>}<BR><BR>" & vbCrLf &
          "不保留列表顺序的复制操作的示例。输入:<BR><BR>" & vbCrLf &
          "列表={<i>A,B,C</i>}<BR><BR>" & vbCrLf &
          "输出:<BR><BR>" & vbCrLf &
          "列表={<i>A,A,A,B,B,B,C,C,C</i>}<BR><BR>"
      End Get
    End Property
  End Class
End Namespace
