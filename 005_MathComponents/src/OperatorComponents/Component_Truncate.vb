' Drops the extreme values from a list, removing an equal count from the low and high ends of the
' sorted set. SolveInstance first checks the factor. It then scans the items to decide whether all
' can be read as integers or all as numbers, parsing text items along the way. Finally it sorts
' and trims the list in the chosen kind. Nulls are skipped and do not appear in the output.
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino

Namespace OperatorComponents
  Public Class Component_Truncate
    Inherits GH_Component

    Public Sub New()
      MyBase.New("截短", "Trunc", "执行数字极值的截断", "数学", "实用")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("输入", "I", "用于截短的输入值", GH_ParamAccess.list)
      pManager.AddNumberParameter("截短系数", "t", "截短系数。必需须介于0.0(无截短)和1.0之间(全部截短)", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("结果", "T", "已截短的集合", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim values As New List(Of IGH_QuickCast)
      Dim rgTruncate As Double = Double.NaN

      If Not (DA.GetDataList(0, values) AndAlso DA.GetData(1, rgTruncate)) Then Return
      If values.Count = 0 Then Return
      ' A factor that is not a valid double gives no output. Factors at or below zero mean no
      ' trimming, and a factor of 1 or more gives no output.
      If Not RhinoMath.IsValidDouble(rgTruncate) Then Return

      If rgTruncate <= 0.0 Then rgTruncate = 0.0
      If rgTruncate >= 1 Then Return

      ' isDecimal stays set only while every item is a boolean or an integer, which selects the
      ' integer path; a floating-point number clears it but keeps isNumber.
      Dim isDecimal As Boolean = True
      Dim isNumber As Boolean = True

      For i As Integer = 0 To values.Count - 1
        If (values(i) Is Nothing) Then Continue For

EvaluateType:
        Select Case values(i).QC_Type
          Case GH_QuickCastType.bool, GH_QuickCastType.int
          Case GH_QuickCastType.num
            isDecimal = False
          Case GH_QuickCastType.text
            ' Text is parsed as an expression. An integer or double result replaces the item, and
            ' the GoTo classifies it again under its new type; any other result rules out both
            ' paths.
            Dim var As Expressions.GH_Variant = GH_Convert.ParseExpression(values(i).QC_Text, True)
            Select Case var.Type
              Case Expressions.GH_VariantType.int
                values(i) = New GH_Integer(var._Int)
                GoTo EvaluateType
              Case Expressions.GH_VariantType.double
                values(i) = New GH_Number(var._Double)
                GoTo EvaluateType
              Case Else
                isDecimal = False
                isNumber = False
            End Select
          Case Else
            isDecimal = False
            isNumber = False
        End Select

        ' Any item that fits neither path, such as a point, stops the solution with an error and
        ' no output.
        If Not isDecimal AndAlso Not isNumber Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "截断需要纯非复数值列表")
          Return
        End If
      Next

      If isDecimal Then
        ' set up result list
        Dim constrained As New List(Of Int32)(values.Count)
        For i As Integer = 0 To values.Count - 1
          If values(i) Is Nothing Then Continue For
          constrained.Add(values(i).QC_Int)
        Next

        ' Convert.ToInt32 rounds halves to even: 10 items at factor 0.5 give 2.5, so 2 are cut
        ' from each end and sorted items 2 to 7 are kept.
        Dim truncateCount As Int32 = Convert.ToInt32(rgTruncate * 0.5 * constrained.Count)
        Dim truncateIndex As Int32 = constrained.Count - truncateCount
        constrained.Sort()

        ' This holds whenever truncateCount is above zero; with zero, the whole list is output
        ' sorted.
        If truncateIndex - truncateCount < constrained.Count Then
          ' Equal values mean the two trims meet in the middle. For example, 4 items at factor 0.9
          ' give 1.8, rounded to 2 from each end, so nothing is left.
          If truncateCount = truncateIndex Then
            constrained.Clear()
          Else
            constrained = constrained.GetRange(truncateCount, truncateIndex - truncateCount)
          End If
        End If
        DA.SetDataList(0, constrained)

      ElseIf isNumber Then
        ' set up result list
        Dim constrained As New List(Of Double)(values.Count)
        For i As Integer = 0 To values.Count - 1
          If values(i) Is Nothing Then Continue For
          constrained.Add(values(i).QC_Num)
        Next

        ' The number path trims exactly as the integer path does, but on doubles read through
        ' QC_Num.
        Dim truncateCount As Int32 = Convert.ToInt32(rgTruncate * 0.5 * constrained.Count)
        Dim truncateIndex As Int32 = constrained.Count - truncateCount
        constrained.Sort()

        If truncateIndex - truncateCount < constrained.Count Then
          If truncateCount = truncateIndex Then
            constrained.Clear()
          Else
            constrained = constrained.GetRange(truncateCount, truncateIndex - truncateCount)
          End If
        End If
        DA.SetDataList(0, constrained)
      End If
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.BoxPlot_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{BD96F893-D57B-4f04-90D0-DCA0D72FF2F9}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property
  End Class
End Namespace
