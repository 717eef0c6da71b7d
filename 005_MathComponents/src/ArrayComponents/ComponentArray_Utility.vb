' Two components cull items from a single input list by position. Component_CullNthItem removes
' each item whose 1-based position is a multiple of the frequency input. Component_CullPattern
' walks a boolean mask alongside the list, restarting the mask from its start whenever it runs
' out, and keeps only the items paired with True. Both exit without setting an output when an
' input cannot be read or the list is empty.
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
  Public Class Component_CullNthItem
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
      MyBase.New("剔除N", "CullN", "剔除(移除)列表中的每个第N个元素。", "集合", "序列")
    End Sub

    ''' <summary>
    ''' Init code is routed to input 1, the cull frequency.
    ''' </summary>
    Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
      AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("列表", "L", "要剔除的列表", GH_ParamAccess.list)
      pManager.AddIntegerParameter("剔除频率", "N", "剔除频率", GH_ParamAccess.item, 2)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("列表", "L", "已剔除的列表", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      ' Nothing gives 0 for an Integer, and the value is replaced when GetData succeeds.
      Dim cullFrequency As Integer = Nothing
      If Not DA.GetData(1, cullFrequency) Then
        Exit Sub
      End If

      ' A frequency of 1 would remove every item, and 0 would make the Mod below divide by zero,
      ' so values under 2 are rejected with an error.
      If cullFrequency < 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "频率必须至少为2")
        Exit Sub
      End If

      Dim args As New List(Of IGH_Goo)
      If Not DA.GetDataList(0, args) Then
        Exit Sub
      End If

      If args.Count = 0 Then
        Exit Sub
      End If

      Dim result As New List(Of IGH_Goo)
      For i As Integer = 0 To args.Count - 1
        ' Positions are counted from 1, so with frequency 3 the items at indices 2, 5, 8 and so on
        ' are removed, and A, B, C, D becomes A, B, D.
        If (i + 1) Mod cullFrequency = 0 Then
          Continue For
        End If
        result.Add(args(i))
      Next

      DA.SetDataList(0, result)
      Return
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.CullNth_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{932B9817-FCC6-4ac3-B5FD-C0E8EEADC53F}")
      End Get
    End Property
    Protected Overrides ReadOnly Property HelpDescription() As String
      Get
        Return Description & "从{频率-1}开始剔除。若你需要偏移剔除频率，你应该考虑使用[剔除模式]电池。<BR><BR>" & vbCrLf & _
               "[剔除N]操作的一个例子。输入:<BR><BR>" & vbCrLf & _
               "列表={<i>A, B, C, D, E, F, G, H, I, J, K, L, M, N</i>} <BR>" & vbCrLf & _
               "频率=3<BR><BR>" & vbCrLf & _
               "输出:<BR><BR>" & vbCrLf & _
               "列表={<i>A, B, D, E, G, H, J, K, M, N</i>}"
      End Get
    End Property
  End Class
  Public Class Component_CullPattern
    Inherits GH_Component

    Public Sub New()
      MyBase.New("剔除模式", "Cull", "在列表中使用重复的位掩码来剔除(移除)元素。", "集合", "序列")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("列表", "L", "要剔除的列表", GH_ParamAccess.list)
      pManager.AddBooleanParameter("剔除模式", "P", "剔除模式", GH_ParamAccess.list)
      ' The default mask False, False, True, True drops the first two items of every four and
      ' keeps the next two.
      DirectCast(Params.Input(1), Param_Boolean).SetPersistentData(New Object() {False, False, True, True})
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("列表", "L", "已剔除的列表", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim values As New List(Of IGH_Goo)
      Dim pattern As New List(Of Boolean)
      If Not DA.GetDataList(0, values) Then
        Exit Sub
      End If
      If Not DA.GetDataList(1, pattern) Then
        Exit Sub
      End If
      ' An empty mask has no entry to read, so the component stops here instead of indexing
      ' pattern(0).
      If values.Count = 0 Or pattern.Count = 0 Then
        Exit Sub
      End If

      ' index tracks the mask position separately from i and wraps to 0 at the end of the mask.
      ' For example, a mask of True, False over five items keeps items 0, 2 and 4.
      Dim index As Integer = 0
      Dim result As New List(Of IGH_Goo)
      For i As Integer = 0 To values.Count - 1
        If pattern(index) Then
          result.Add(values(i))
        End If

        index += 1
        If index >= pattern.Count Then
          index = 0
        End If
      Next

      DA.SetDataList(0, result)
      Return
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.CullPattern_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{008E9A6F-478A-4813-8C8A-546273BC3A6B}")
      End Get
    End Property
    Protected Overrides ReadOnly Property HelpDescription() As String
      Get
        Return Description & "位掩码被定义为一个布尔值列表。重复位掩码，直到数据列表中的全部元素都被评估为止。<BR><BR>" & vbCrLf & _
               "[剔除模式]操作的一个例子。输入:<BR><BR>" & vbCrLf & _
               "列表={<i>A, B, C, D, E, F, G, H, I, J, K, L, M, N</i>} <BR>" & vbCrLf & _
               "模式={<i>True, True, False, False</i>}<BR><BR>" & vbCrLf & _
               "输出:<BR><BR>" & vbCrLf & _
               "列表={<i>A, B, E, F, I, J, M, N</i>}"
      End Get
    End Property
  End Class
End Namespace
