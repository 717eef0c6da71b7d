' Provides Grasshopper components that fold a list into a running result or compare neighbouring
' items. The current mass addition and multiplication components convert each input to a
' quick-cast value and seed an accumulator with the first item. They combine that accumulator with
' each later item through the shared Addition or Multiplication operation and output every
' intermediate value; hidden number-only variants do the same with plain doubles. A
' series-addition component greedily picks summands from an integer pool until it reaches a goal
' measured from a start value. A relative-difference component first checks that all items share
' one numeric or vector kind, then subtracts each item from the next.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports MathComponents.Operations

Namespace OperatorComponents

#Region "Obsolete"

    ''' <summary>
    ''' Sums a list of numbers into one value using plain Double arithmetic; hidden exposure keeps
    ''' it off the toolbar.
    ''' </summary>
    Public Class Component_MassAddition_OBSOLETE
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("累加", "MA", "Perform mass addition of a list of numbers", "Scalar", "实用")
        End Sub

#End Region

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddNumberParameter("输入", "I", "Input values for mass addition", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddNumberParameter("结果", "R", "Resulting of mass addition", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim data As New List(Of GH_Number)

            If DA.GetDataList(0, data) Then
                Dim result As Double = 0

                For Each number As GH_Number In data
                    ' Null entries are skipped rather than treated as zero or as errors, so [1,
                    ' null, 2] gives 3.
                    If number IsNot Nothing Then
                        result += number.Value
                    End If
                Next

                DA.SetData(0, New GH_Number(result))
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{BB64B2FB-F87A-432f-86F8-393F4EE21310}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MassAddition_24x24
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Hidden summing component that also returns the running total after each non-null item.
    ''' </summary>
    Public Class Component_MassAddition_OBSOLETE_AS_WELL
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("累加", "MA", "Perform mass addition of a list of numbers", "Scalar", "实用")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddNumberParameter("输入", "I", "Input values for mass addition", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddNumberParameter("结果", "R", "Resulting of mass addition", GH_ParamAccess.item)
            pManager.AddNumberParameter("Partial Result", "Pr", "局部结果列表", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim data As New List(Of GH_Number)

            If DA.GetDataList(0, data) Then
                Dim result As New List(Of GH_Number)
                Dim temp As Double = 0

                For t As Integer = 0 To data.Count - 1
                    If data(t) IsNot Nothing Then
                        temp += data(t).Value

                        ' The first non-null item is duplicated rather than reused, and each later
                        ' partial is the previous partial plus the item. Nulls add nothing to
                        ' either list, so [1, null, 2, 3] gives R = 6 and Pr = [1, 3, 6], one
                        ' entry shorter than the input.
                        If result.Count = 0 Then
                            result.Add(data(t).DuplicateNumber)
                        Else
                            result.Add(New GH_Number(result(result.Count - 1).Value + data(t).Value))
                        End If
                    End If
                Next

                ' temp and the last entry of result hold the same total, but temp is still 0 when
                ' every item is null, while result is then empty.
                DA.SetData(0, temp)
                DA.SetDataList(1, result)
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{74D95062-0BEC-4a4e-9026-5141FCA954A6}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MassAddition_24x24
            End Get
        End Property

#End Region

    End Class

#End Region

    ''' <summary>
    ''' Adds any values that the Addition operation supports, reporting the total and every partial
    ''' sum in input order.
    ''' </summary>
    Public Class Component_MassAddition
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("累加", "MA", "对一列项执行累加", "数学", "运算符")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            ' A generic parameter lets any goo arrive; which types actually work is decided by
            ' Operation.GooToQuickType and Addition, not here.
            pManager.AddGenericParameter("输入", "I", "累加的输入值", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "R", "累加的结果", GH_ParamAccess.item)
            pManager.AddGenericParameter("局部结果", "Pr", "局部结果列表", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim goo_data As New List(Of IGH_Goo)

            If DA.GetDataList(0, goo_data) Then
                Dim data As List(Of IGH_QuickCast) = Operation.GooToQuickType(goo_data)

                ' A count mismatch means GooToQuickType did not return one value per input. The
                ' error is raised, but the fold still runs on what was returned, so Pr positions
                ' may no longer match input positions.
                If data.Count <> goo_data.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部输入数据类型都被支持")
                End If

                ' With nothing to fold, neither output is set.
                If Not data.Count = 0 Then
                    ' The first item seeds the accumulator and is also the first partial, so a
                    ' one-item list returns that item for both R and Pr.
                    Dim temp As IGH_QuickCast = data(0)
                    Dim result As List(Of IGH_QuickCast) = New List(Of IGH_QuickCast)
                    result.Add(temp)

                    Dim instance As Addition = Addition.Instance

                    For t = 1 To data.Count - 1
                        Dim res As IGH_QuickCast = Nothing
                        ' Perform writes the combined value into res and returns a message. When
                        ' res stays Nothing, that message becomes the error, the item is skipped
                        ' and the accumulator is unchanged. When every step succeeds, [1, 2, 3]
                        ' yields Pr = [1, 3, 6] and R = 6.
                        Dim resultMessage As String = instance.Perform(temp, data(t), res)

                        If res Is Nothing Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, resultMessage)
                        Else
                            temp = res
                            result.Add(res)
                        End If
                    Next

                    DA.SetData(0, temp)
                    DA.SetDataList(1, result)
                End If
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' The GUID identifies the component in saved definitions, so changing it would
                ' detach existing instances.
                Return New Guid("{5B850221-B527-4bd6-8C62-E94168CD6EFA}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MassAddition_24x24
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Same fold as mass addition, with Multiplication combining the accumulator and each later
    ''' item; [2, 3, 4] gives Pr = [2, 6, 24] and R = 24.
    ''' </summary>
    Public Class Component_MassMultiplication
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("累乘", "MM", "对一列项目执行累乘", "数学", "运算符")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("输入", "I", "累乘的输入值", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "R", "累乘的结果", GH_ParamAccess.item)
            pManager.AddGenericParameter("局部结果", "Pr", "局部结果列表", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim data_goo As New List(Of IGH_Goo)

            If DA.GetDataList(0, data_goo) Then
                Dim data As List(Of IGH_QuickCast) = Operations.Operation.GooToQuickType(data_goo)

                If data.Count <> data_goo.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "并非全部输入数据类型都被支持")
                End If

                If Not data.Count = 0 Then
                    Dim temp As IGH_QuickCast = data(0)
                    Dim result As List(Of IGH_QuickCast) = New List(Of IGH_QuickCast)
                    result.Add(temp)

                    Dim instance As Multiplication = Multiplication.Instance

                    For t = 1 To data.Count - 1
                        Dim res As IGH_QuickCast = Nothing
                        ' A failing step leaves temp unchanged, so that item is left out of the
                        ' product and gets no entry in Pr.
                        Dim resultMessage As String = instance.Perform(temp, data(t), res)

                        If res Is Nothing Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, resultMessage)
                        Else
                            temp = res
                            result.Add(res)
                        End If
                    Next

                    DA.SetData(0, temp)
                    DA.SetDataList(1, result)
                End If
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{E44C1BD7-72CC-4697-80C9-02787BAF7BB4}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MassMultiplication_24x24
            End Get
        End Property

#End Region

    End Class

#Region "Obsolete"

    ''' <summary>
    ''' Hidden number-only multiplication that applies every input to a running product, so [2, 3,
    ''' 4] gives Pr = [2, 6, 24] and R = 24.
    ''' </summary>
    Public Class Component_MassMultiplication_OBSOLETE
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("累乘", "MM", "对一列数值执行累乘", "数学", "运算符")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddNumberParameter("输入", "I", "要累乘的输入项", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddNumberParameter("结果", "R", "累乘的结果", GH_ParamAccess.item)
            pManager.AddNumberParameter("局部结果", "Pr", "局部结果列表", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim data As New List(Of Double)

            If DA.GetDataList(0, data) Then
                Dim result As New List(Of GH_Number)
                ' Starting at 1 makes the first partial equal to the first value. An empty list
                ' that passes GetDataList leaves R at 1 and Pr empty.
                Dim temp As Double = 1

                For t As Integer = 0 To data.Count - 1
                    temp *= data(t)
                    result.Add(New GH_Number(temp))
                Next

                DA.SetData(0, temp)
                DA.SetDataList(1, result)
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{921775F7-BF22-4cfc-A4DB-C415A56069C4}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MassMultiplication_24x24
            End Get
        End Property

#End Region

    End Class

#End Region

    ''' <summary>
    ''' Searches an integer pool for summands that carry a start value to a goal. It returns the
    ''' chosen summands and the distance still left to the goal; hidden exposure keeps it off the
    ''' toolbar.
    ''' </summary>
    Public Class Component_AdditionSeries
        Inherits GH_Component

#Region "Private class: Sequence"

        Private Class Sequence

#Region "Fields"

            Private ReadOnly _series As Stack(Of Integer)

            Private _sum As Long = 0

#End Region

#Region "Constructors"

            Public Sub New()
                Me._series = New Stack(Of Integer)()
                Me._sum = 0
            End Sub

            Private Sub New(ByVal other As Sequence)
                Me._series = New Stack(Of Integer)(other._series)
                Me._sum = other._sum
            End Sub

            Public Function Duplicate() As Sequence
                Return New Sequence(Me)
            End Function

#End Region

#Region "Methods"

            Public Sub Push(ByVal number As Integer)
                Me._series.Push(number)
                Me._sum += number
            End Sub

            Public Function Pop() As Integer
                Dim number As Integer = Me._series.Pop()
                Me._sum -= number
                Return number
            End Function

            Public Sub Invert()
                Dim array As Integer() = Me._series.ToArray()
                Me._series.Clear()

                For t As Integer = array.Length - 1 To 0 Step -1
                    Me._series.Push(-array(t))
                Next

                Me._sum = -Me._sum
            End Sub

#End Region

#Region "Properties"

            Public ReadOnly Property Length() As Integer
                Get
                    Return Me._series.Count
                End Get
            End Property

            Public ReadOnly Property Sum() As Long
                Get
                    Return Me._sum
                End Get
            End Property

#End Region

        End Class

#End Region

#Region "Private class: SequenceSolver"

        Private Class SequenceSolver

#Region "Fields"

            Private ReadOnly _set As List(Of Integer)

#End Region

#Region "Constructors"

            Public Sub New(ByVal [set] As List(Of Integer))
                Me._set = New List(Of Integer)()

                For Each number As Integer In [set]
                    If Not number = 0 AndAlso Not Me._set.Contains(number) Then
                        Me._set.Add(number)
                    End If
                Next
            End Sub

#End Region

#Region "Methods"

            Public Function Solve(ByVal target As Integer, ByVal overstep As Boolean) As Sequence
                If target = 0 Then
                    Return New Sequence()
                End If

                If Me._set.Count = 0 Then
                    Return New Sequence()
                End If

                Dim inversion As Boolean = target < 0

                If inversion Then
                    target = Math.Abs(target)

                    For t As Integer = 0 To Me._set.Count - 1
                        Me._set(t) = -Me._set(t)
                    Next
                End If

                Dim current As New Sequence()
                Dim minLength As Integer = Integer.MaxValue
                Dim minDifference As Long = Long.MaxValue
                Dim stack As Integer = Me._set.Count - 1
                Dim usedIndices As New Stack(Of Integer)()
                Dim temp As New Sequence()
                temp.Push(Me._set(0))

                Do
                    Dim sum As Long = temp.Sum

                    If sum = target Then
                        Return temp
                    End If

                    If sum > target AndAlso Not overstep Then
                        temp.Pop()
                        Continue Do
                    End If

                    Dim difference As Long = Math.Abs(sum - target)

                    If difference < minDifference Then
                        current = temp.Duplicate()
                        minDifference = difference
                        minLength = temp.Length
                    End If

                    If difference = minDifference AndAlso temp.Length < minLength Then
                        current = temp.Duplicate()
                        minDifference = difference
                        minLength = temp.Length
                    End If

                    If sum > target Then
                        temp.Pop()
                        Continue Do
                    End If
                Loop
            End Function

#End Region

        End Class

#End Region

#Region "Constructors"

        Public Sub New()
            MyBase.New("Series Addition", "SA", "Perform serial addition until a goal has been reached", "数学", "运算符")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddIntegerParameter("数值", "N", "Number pool from which to take summands", GH_ParamAccess.list)
            ' Goal defaults to 100 and start to 0, so with nothing connected to them the search
            ' looks for summands totalling 100.
            pManager.AddIntegerParameter("Goal", "G", "Goal value of addition series", GH_ParamAccess.item, 100)
            pManager.AddIntegerParameter("起始", "S", "Starting value of addition series", GH_ParamAccess.item, 0)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddIntegerParameter("系列", "S", "Addition series", GH_ParamAccess.list)
            pManager.AddIntegerParameter("Remainder", "R", "Difference between series summation and goal", GH_ParamAccess.item)
        End Sub

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return MyBase.Icon
            End Get
        End Property

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{586706A8-109B-43EC-B581-743E920C951A}")
            End Get
        End Property

#End Region

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim [set] As New List(Of Integer)

            If DA.GetDataList(0, [set]) Then
                Dim goal As Integer
                Dim start As Integer

                ' Start is read before goal; if either read fails, the method returns without
                ' setting any output.
                If Not DA.GetData(2, start) Then Return

                If Not DA.GetData(1, goal) Then Return

                Dim result As New List(Of Integer)
                Dim repetitive As New HashSet(Of Integer)
                ' From here goal is the distance to cover from start, and current is the sum of
                ' the chosen summands, both measured relative to start. Goal 100 with start 30
                ' therefore looks for summands totalling 70.
                goal -= start
                Dim current = 0

                While True
                    ' This also catches a goal equal to start on the first pass, which returns an
                    ' empty series with remainder 0.
                    If current = goal Then
                        DA.SetDataList(0, result)
                        DA.SetData(1, goal - current)
                        Exit Sub
                    End If

                    ' Caps the series at just over 500000 summands; the partial series is output,
                    ' but Remainder is left unset.
                    If result.Count > 500000 Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Addition sequence is getting too long, outputting partial result.")
                        DA.SetDataList(0, result)
                        Exit Sub
                    End If

                    Dim repeated As Boolean = False

                    ' Each pass scans the pool in input order, takes the first number that
                    ' qualifies, then restarts the scan. There is no backtracking: pool [5, 3]
                    ' with goal 11 takes 5 and 5, rejects 15 and 13 as overshoots, and stops with
                    ' series [5, 5] and remainder 1.
                    For Each number As Integer In [set]
                        Dim sum As Integer = current + number

                        ' An exact hit ends the search at once with remainder 0, before any
                        ' direction or repetition check.
                        If sum = goal Then
                            result.Add(number)
                            DA.SetDataList(0, result)
                            DA.SetData(1, 0)
                            Exit Sub
                        End If

                        ' Totals past the goal on the goal's side are rejected, so a positive goal
                        ' is never overshot and a negative goal never undershot.
                        If goal > 0 AndAlso sum > goal Then
                            Continue For
                        End If

                        If goal < 0 AndAlso sum < goal Then
                            Continue For
                        End If

                        ' repetitive holds every running total reached so far. Rejecting a total
                        ' seen before stops opposite summands such as +3 and -3 from cycling, and
                        ' the rejection is remembered for the error below.
                        If repetitive.Contains(sum) Then
                            repeated = True
                            Continue For
                        End If

                        ' A candidate that moves the total further from the goal is rejected; one
                        ' that leaves the distance unchanged is still accepted.
                        If Math.Abs(goal - current) < Math.Abs(goal - sum) Then
                            Continue For
                        End If

                        ' Continue While leaves the For Each, so the next scan starts again at the
                        ' first pool number from the new total.
                        current = sum
                        result.Add(number)
                        repetitive.Add(current)
                        Continue While
                    Next

                    ' This point is reached only when no pool number qualified. The error appears
                    ' only if at least one candidate was rejected because its total had been seen,
                    ' and the partial series and remainder are output either way.
                    If repeated Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Addition sequence results in a repetitive loop")
                    End If

                    DA.SetDataList(0, result)
                    DA.SetData(1, goal - current)
                    Exit While
                End While
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Outputs the change between each item and the one before it, for lists of integers, numbers,
    ''' points or vectors.
    ''' </summary>
    Public Class Component_RelativeDifferences
        Inherits GH_Component

#Region "Constructors"

        Public Sub New()
            MyBase.New("相对偏差", "RelDif", "计算数据列表的相对偏差", "数学", "运算符")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("值", "V", "要操作的数据列表(允许的数值或点或向量)", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("偏差", "D", "连续项之间的偏差", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim quickData As New List(Of IGH_QuickCast)

            If DA.GetDataList(0, quickData) Then
                Dim integers As Boolean = False
                Dim numbers As Boolean = False
                Dim vectors As Boolean = False

                ' The scan only records which kinds occur; any null item or unsupported kind
                ' aborts without output.
                For Each item As IGH_QuickCast In quickData
                    If item Is Nothing Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏差只能计算没有空元素的列表")
                        Exit Sub
                    End If

                    Select Case item.QC_Type
                        ' Booleans are grouped with integers and are later read through QC_Int.
                        Case GH_QuickCastType.bool, GH_QuickCastType.int
                            integers = True
                        Case GH_QuickCastType.num
                            numbers = True
                        Case GH_QuickCastType.pt, GH_QuickCastType.vec
                            vectors = True
                        Case Else
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏差只能计算整数、数值、点和向量")
                            Exit Sub
                    End Select
                Next

                ' Integers and numbers may mix with each other, but neither may mix with points or
                ' vectors, since a scalar and a vector are not subtracted here.
                If integers Or numbers Then
                    If vectors Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "只能在相同基本类型的数据之间计算偏差。")
                        Exit Sub
                    End If
                End If

                Dim result As List(Of IGH_Goo) = Nothing

                ' Numbers take priority over integers, so a list holding any number is computed
                ' entirely as doubles through QC_Num; for example [1, 2.5] gives [0, 1.5].
                If numbers Then
                    result = ComputeNumbers(quickData)
                ElseIf integers Then
                    result = ComputeIntegers(quickData)
                ElseIf vectors Then
                    result = ComputeVectors(quickData)
                End If

                DA.SetDataList(0, result)
            End If
        End Sub

        ''' <summary>
        ''' Each compute function emits a zero first, so the output has one entry per input, then
        ''' emits each later item minus its predecessor; [3, 7, 4] gives [0, 4, -3]. data(0) is only
        ''' reached after a kind flag was set, which needs at least one item.
        ''' </summary>
        Private Function ComputeIntegers(ByVal data As List(Of IGH_QuickCast)) As List(Of IGH_Goo)
            Dim resultData As New List(Of IGH_Goo)
            resultData.Add(New GH_Integer(0))

            Dim previous As Integer = data(0).QC_Int

            For t As Integer = 1 To data.Count - 1
                Dim current As Integer = data(t).QC_Int
                resultData.Add(New GH_Integer(current - previous))
                previous = current
            Next

            Return resultData
        End Function

        Private Function ComputeNumbers(ByVal data As List(Of IGH_QuickCast)) As List(Of IGH_Goo)
            Dim resultData As New List(Of IGH_Goo)
            resultData.Add(New GH_Number(0))

            Dim previous As Double = data(0).QC_Num

            For t As Integer = 1 To data.Count - 1
                Dim current As Double = data(t).QC_Num
                resultData.Add(New GH_Number(current - previous))
                previous = current
            Next

            Return resultData
        End Function

        ''' <summary>
        ''' Points and vectors are both read through QC_Vec, so they may be mixed. Vectors (1,0,0)
        ''' and (4,2,0) give the zero vector, then (3,2,0).
        ''' </summary>
        Private Function ComputeVectors(ByVal data As List(Of IGH_QuickCast)) As List(Of IGH_Goo)
            Dim resultData As New List(Of IGH_Goo)
            resultData.Add(New GH_Vector(Rhino.Geometry.Vector3d.Zero))

            Dim previous As Rhino.Geometry.Vector3d = data(0).QC_Vec

            For t As Integer = 1 To data.Count - 1
                Dim current As Rhino.Geometry.Vector3d = data(t).QC_Vec
                resultData.Add(New GH_Vector(current - previous))
                previous = current
            Next

            Return resultData
        End Function

#End Region

#Region "Properties"

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.RelativeDifference_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{DD17D442-3776-40b3-AD5B-5E188B56BD4C}")
            End Get
        End Property

#End Region

    End Class

End Namespace
