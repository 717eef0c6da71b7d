' Smooths a list of numbers by moving each value toward the mean of its neighbours, with optional
' fixed ends and wrap-around. SolveInstance reads the inputs and returns the list unchanged for
' trivial cases. It then tags each entry with a NumberType, calls BlurNumbers once per iteration
' and rebuilds GH_Number output. The types array is fixed before the first pass and shared by
' every pass, so null, NaN and infinite entries never move and never act as neighbours. Nulls come
' back as nulls, so positions stay aligned with the input.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports System.Collections.Generic

Imports System.Math

Namespace OperatorComponents
  Public Class Component_BlurNumbers
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the BlurNumbers class.
    ''' </summary>
    Public Sub New()
      MyBase.New("模糊数值", "NBlur", "通过求相邻值的平均值来模糊数值列表", "数学", "实用")
    End Sub

    ''' <summary>
    ''' Provides an Icon for the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.BlurNumbers_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{57E1D392-E3FB-4DE9-BE98-982854A92351}")
      End Get
    End Property

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddNumberParameter("数值", "N", "要模糊的数值", GH_ParamAccess.list)
      pManager.AddNumberParameter("强度", "S", "模糊强度(0=无,1=充分)", GH_ParamAccess.item, 0.5)
      pManager.AddIntegerParameter("迭代", "I", "连续模糊迭代数", GH_ParamAccess.item, 1)
      pManager.AddBooleanParameter("锁定", "L", "锁定第一个和最后一个值", GH_ParamAccess.item, True)
      pManager.AddBooleanParameter("换行", "W", "把此列表当作一个周期性集合", GH_ParamAccess.item, False)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("数值", "N", "已模糊的数值", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA"></param>
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim ghNums As New List(Of GH_Number)

      Dim lockEnds As Boolean = False
      Dim cyclical As Boolean = False
      Dim iterations As Integer = 0
      Dim blurStrength As Double = 0.5


      ' All five inputs must be read, else nothing is output.
      If Not (DA.GetDataList(0, ghNums) AndAlso DA.GetData(1, blurStrength) AndAlso
        DA.GetData(2, iterations) AndAlso DA.GetData(3, lockEnds) AndAlso DA.GetData(4, cyclical)) Then Return

      ' Negative or zero iteration counts, near-zero strength and lists with fewer than two values
      ' all pass the input through unchanged; only the negative count also raises an error.
      If iterations < 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "迭代必须是一个正整数")
        DA.SetDataList(0, ghNums)
        Return
      End If

      If iterations = 0 Then
        DA.SetDataList(0, ghNums)
        Return
      End If

      If Abs(blurStrength) < 1.0E-64 Then
        DA.SetDataList(0, ghNums)
        Return
      End If

      If ghNums.Count < 2 Then
        DA.SetDataList(0, ghNums)
        Return
      End If

      ' Two values with lockEnds set are returned unchanged whether or not the list is cyclical.
      If ghNums.Count = 2 Then
        If lockEnds Then
          DA.SetDataList(0, ghNums)
          Return
        End If
      End If


      Dim nums(ghNums.Count - 1) As Double
      Dim types(ghNums.Count - 1) As NumberType
      ' Classification happens once; later passes update only nums, so an entry's type never
      ' changes.
      For i As Integer = 0 To ghNums.Count - 1
        If ghNums.Item(i) Is Nothing Then
          types(i) = NumberType.Null
          nums(i) = Double.NaN
        ElseIf Double.IsNaN(ghNums.Item(i).Value) Then
          types(i) = NumberType.NaN
          nums(i) = Double.NaN
        ElseIf Double.IsInfinity(ghNums.Item(i).Value) Then
          types(i) = NumberType.Infinity
          nums(i) = ghNums.Item(i).Value
        Else
          types(i) = NumberType.Valid
          nums(i) = ghNums.Item(i).Value
        End If
      Next

      For i As Integer = 1 To iterations
        ' The check runs before each pass, so at most 1,000,000 passes run before the warning.
        If i > 1000000 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "迭代次数被限制为100万次。")
          Exit For
        End If
        ' Each pass returns a new array built from the previous one.
        nums = BlurNumbers(nums, types, lockEnds, cyclical, blurStrength)
      Next

      Dim newGhNums As New List(Of GH_Number)(nums.Length)
      For i As Integer = 0 To nums.Length - 1
        ' Only nulls are restored as Nothing; NaN and infinite values are wrapped as numbers
        ' again.
        If types(i) = NumberType.Null Then
          newGhNums.Add(Nothing)
        Else
          newGhNums.Add(New GH_Number(nums(i)))
        End If
      Next

      DA.SetDataList(0, newGhNums)
    End Sub

    ''' <summary>
    ''' Performs one blur pass. Every result is computed from the untouched input array and written
    ''' to a copy. The loop order therefore doesn't matter, and a value moved earlier in the pass
    ''' does not feed its neighbour.
    ''' </summary>
    Private Shared Function BlurNumbers(ByVal numbers As Double(), ByVal types As NumberType(), ByVal lockEnds As Boolean, ByVal cyclical As Boolean, ByVal strength As Double) As Double()
      Dim maxIndex As Integer = numbers.Length - 1

      ' Clone array to form results
      Dim results As Double() = numbers.Clone()

      For i As Integer = 0 To maxIndex
        If types(i) <> NumberType.Valid Then Continue For

        ' Neighbour indices wrap to the other end only when cyclical; otherwise -1 marks a missing
        ' neighbour.
        Dim imin As Integer = i - 1
        If imin < 0 Then
          If cyclical Then
            imin = maxIndex
          Else
            imin = -1
          End If
        End If

        Dim imax As Integer = i + 1
        If imax > maxIndex Then
          If cyclical Then
            imax = 0
          Else
            imax = -1
          End If
        End If

        ' A neighbour that is not Valid counts as missing, so a null or NaN splits the list like
        ' an end. With lockEnds set, a value beside such an entry is held fixed just as a list end
        ' is.
        If imin >= 0 AndAlso types(imin) <> NumberType.Valid Then imin = -1
        If imax >= 0 AndAlso types(imax) <> NumberType.Valid Then imax = -1

        ' No valid neighbours
        If imin = -1 AndAlso imax = -1 Then Continue For
        ' lockEnds is true and one of the neighbours is an end
        If lockEnds AndAlso (imin = -1 OrElse imax = -1) Then Continue For

        Dim value As Double = numbers(i)
        Dim blur As Double

        ' With both neighbours the target is their average; with one, that neighbour alone.
        If imin >= 0 Then
          If imax >= 0 Then
            blur = 0.5 * numbers(imin) + 0.5 * numbers(imax)
          Else
            blur = numbers(imin)
          End If
        ElseIf imax >= 0 Then
          blur = numbers(imax)
        Else
          blur = value
        End If

        ' Moves the value toward the target by linear interpolation. With neighbours 0 and 10,
        ' value 2 and strength 0.5, the target is 5 and the result is 2 + 0.5 * 3 = 3.5. Strength
        ' 1 replaces the value with the target.
        results(i) = value + strength * (blur - value)
      Next

      Return results
    End Function

    ''' <summary>
    ''' Represents the type of a number. Alternative to Nullable.
    ''' </summary>
    Private Enum NumberType As Byte
      Null = 0
      NaN = 1
      Infinity = 2
      ''' <summary>
      ''' Only Valid entries are blurred or read as neighbours.
      ''' </summary>
      Valid = 3
    End Enum
  End Class
End Namespace
