' Averages a list of mixed-type Grasshopper values using a parallel list of weights, producing a
' number, complex number, point, vector or colour. SolveInstance first scans each non-null item
' and clears the flags for result types that the item's quick-cast type rules out. It then sums
' value times weight in the first surviving type, in the order number, complex, point, vector,
' colour, and divides by the summed weights.
Imports Grasshopper.Kernel
Imports GH = Grasshopper
Imports System.Runtime.InteropServices

Namespace OperatorComponents
Public Class Component_WeightedAverage
  Inherits GH_Component

  Public Sub New()
    MyBase.New("加权平均", "Wav", "求解一组项的算术加权平均", "数学", "实用")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddGenericParameter("输入", "I", "输入平均值", GH_ParamAccess.list)
    pManager.AddNumberParameter("权重", "W", "每个值的权重集合", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddGenericParameter("算术平均值", "AM", "全部输入值的算术平均值", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim values As New List(Of Types.IGH_QuickCast)
    If Not DA.GetDataList(0, values) Then Return
    ' An empty value list produces no output and no message.
    If values.Count = 0 Then Return

    Dim weights As New List(Of Double)
    If Not DA.GetDataList(1, weights) Then Return

    ' Weights pair with values by index, so the two counts must match exactly.
    If weights.Count <> values.Count Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你必须提供同等量的权重和值")
      Return
    End If

    ' All five flags start True and items can only clear them, so the surviving set is the
    ' intersection over the whole list.
    Dim convertibleToNum As Boolean = True
    Dim convertibleToComplex As Boolean = True
    Dim convertibleToPt As Boolean = True
    Dim convertibleToVec As Boolean = True
    Dim convertibleToCol As Boolean = True

    For i = 0 To values.Count - 1
      ' Null items are skipped here and in every summing loop, so their weights are also left out
      ' of the divisor.
      If values(i) Is Nothing Then Continue For

      'Check Type
      Dim _type As Types.GH_QuickCastType = values(i).QC_Type

      ' Numeric types still allow complex, so a mix of int and complex ends up complex. A point
      ' leaves vector open but a vector closes point, so points mixed with vectors are averaged as
      ' vectors. Types not listed here change no flag.
      Select Case _type
        Case Grasshopper.Kernel.Types.GH_QuickCastType.bool,
           Grasshopper.Kernel.Types.GH_QuickCastType.int,
           Grasshopper.Kernel.Types.GH_QuickCastType.num
          convertibleToPt = False
          convertibleToVec = False
          convertibleToCol = False
        Case Grasshopper.Kernel.Types.GH_QuickCastType.complex
          convertibleToNum = False
          convertibleToPt = False
          convertibleToVec = False
          convertibleToCol = False
        Case Grasshopper.Kernel.Types.GH_QuickCastType.pt
          convertibleToNum = False
          convertibleToComplex = False
          convertibleToCol = False
        Case Grasshopper.Kernel.Types.GH_QuickCastType.vec
          convertibleToNum = False
          convertibleToComplex = False
          convertibleToPt = False
          convertibleToCol = False
        Case Grasshopper.Kernel.Types.GH_QuickCastType.col
          convertibleToNum = False
          convertibleToComplex = False
          convertibleToPt = False
          convertibleToVec = False
      End Select

      'Check continuation
      If (Not convertibleToNum AndAlso Not convertibleToComplex AndAlso Not convertibleToPt AndAlso Not convertibleToVec) AndAlso Not convertibleToCol Then
        ' For example, a number followed by a colour clears every flag and aborts with this error.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "平均操作所需列表中数据类型应相同")
        Return
      End If
    Next

    'Calculate average
    If convertibleToNum Then
      ' If every item is null, all flags stay True and this branch runs with a total weight of 0,
      ' which then reports the zero-weight error.
      Dim _av As Double = 0
      Dim weight As Double = 0
      For i = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For
        _av += values(i).QC_Num() * weights(i)
        weight += weights(i)
      Next

      ' Weights that sum to zero, such as 1 and -1, are rejected here before the division.
      If weight = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部值的附加权重等于零,这是无效的") : Return
      DA.SetData(0, _av / weight)
      Return

    ElseIf convertibleToComplex Then
      Dim _av As New Types.Complex(0, 0)
      Dim weight As Double = 0
      For i = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For
        _av += values(i).QC_Complex() * weights(i)
        weight += weights(i)
      Next

      If weight = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部值的附加权重等于零,这是无效的") : Return
      DA.SetData(0, _av / weight)
      Return

    ElseIf convertibleToPt Then
      Dim _av As New Rhino.Geometry.Point3d(0, 0, 0)
      Dim weight As Double = 0
      For i = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For
        _av += values(i).QC_Pt() * weights(i)
        weight += weights(i)
      Next

      If weight = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部值的附加权重等于零,这是无效的") : Return
      DA.SetData(0, _av / weight)
      Return

    ElseIf convertibleToVec Then
      Dim _av As New Rhino.Geometry.Vector3d(0, 0, 0)
      Dim weight As Double = 0
      For i = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For
        _av += values(i).QC_Vec() * weights(i)
        weight += weights(i)
      Next

      If weight = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部值的附加权重等于零,这是无效的") : Return
      DA.SetData(0, _av / weight)
      Return

    ElseIf convertibleToCol Then
      ' Each colour channel is accumulated independently as a double across the whole list.
      Dim _a As Double = 0
      Dim _r As Double = 0
      Dim _g As Double = 0
      Dim _b As Double = 0
      Dim weight As Double = 0
      For i = 0 To values.Count - 1
        If values(i) Is Nothing Then Continue For

        Dim _col As Drawing.Color = values(i).QC_Col()

        _a += _col.A * weights(i)
        _r += _col.R * weights(i)
        _g += _col.G * weights(i)
        _b += _col.B * weights(i)

        weight += weights(i)
      Next

      If weight = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "全部值的附加权重等于零,这是无效的") : Return
      ' Each channel is divided by the total weight and rounded with Convert.ToInt32. For example,
      ' red 100 with weight 1 and red 200 with weight 3 give (100 + 600) / 4 = 175.
      DA.SetData(0, MathComponents.ColourComponents.ColourUtil.ColourFromARGB(Convert.ToInt32(_a / weight), Convert.ToInt32(_r / weight), Convert.ToInt32(_g / weight), Convert.ToInt32(_b / weight)))
      Return

    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.hidden
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{338666EB-14C5-4d9b-82E2-2B5BE60655DF}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
    Get
      Return My.Resources.WeightedAverage_24x24
    End Get
  End Property

End Class
End Namespace
