' Provides two generic comparison operators and a variable-input extremes component.
' Operator_Minimum and Operator_Maximum inherit from AbstractGenericOperator and override
' functions for particular pairs of input types, comparing integers and numbers by value, vectors
' by length and colours by brightness. Component_Extremes collects any number of optional inputs
' as quick-cast values and settles on one common type through CompareTypes. It then scans the
' collected values for the lowest and highest. Its IGH_VariableParameterComponent members let
' users add or remove inputs, and VariableParameterMaintenance keeps their names, descriptions and
' optional flags consistent.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

Namespace OperatorComponents

    Public Class Operator_Minimum
        Inherits AbstractGenericOperator

#Region " Component "

        Public Sub New()
            MyBase.New("最小值", "Min", _
                       "返回两个项中的较小者。", _
                       "数学", "实用")
        End Sub
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.Minimum_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{57308B30-772D-4919-AC67-E86C18F3A996}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("A", "A", "要对照的第一项", GH_ParamAccess.item)
            pManager.AddGenericParameter("B", "B", "要对照的第二项", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "R", "A和B的较小者", GH_ParamAccess.item)
        End Sub

#End Region

        ''' <summary>
        ''' Each override handles one combination of input types. Returning Object lets the result
        ''' keep its own type: Integer, Double, Vector3d or Color.
        ''' </summary>
        Protected Overrides Function IntInt(A As System.Int32, B As System.Int32) As Object
            Return Math.Min(A, B)
        End Function
        Protected Overrides Function NumNum(A As System.Double, B As System.Double) As Object
            Return Math.Min(A, B)
        End Function
        Protected Overrides Function VecVec(A As Rhino.Geometry.Vector3d, B As Rhino.Geometry.Vector3d) As Object
            ' Vectors compare by length only, and equal lengths return B, so (3,0,0) against
            ' (0,3,0) yields B.
            If A.Length < B.Length Then Return A Else Return B
        End Function
        Protected Overrides Function ColCol(A As System.Drawing.Color, B As System.Drawing.Color) As Object
            ' Compares the HSL lightness from Color.GetBrightness, which runs from 0 to 1. Pure
            ' red is 0.5 and white is 1, so red wins, and ties return B.
            If A.GetBrightness < B.GetBrightness Then Return A Else Return B
        End Function
    End Class
    Public Class Operator_Maximum
        Inherits AbstractGenericOperator

#Region " Component "

        Public Sub New()
            MyBase.New("最大值", "Max", _
                       "返回两个项中的较大者。", _
                       "数学", "实用")
        End Sub
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.Maximum_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{0D1E2027-F153-460d-84C0-F9AF431B08CB}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("A", "A", "要对照的第一项", GH_ParamAccess.item)
            pManager.AddGenericParameter("B", "B", "要对照的第二项", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "R", "A和B的较大者", GH_ParamAccess.item)
        End Sub

#End Region

        Protected Overrides Function IntInt(A As System.Int32, B As System.Int32) As Object
            Return Math.Max(A, B)
        End Function
        Protected Overrides Function NumNum(A As System.Double, B As System.Double) As Object
            Return Math.Max(A, B)
        End Function
        Protected Overrides Function VecVec(A As Rhino.Geometry.Vector3d, B As Rhino.Geometry.Vector3d) As Object
            ' Mirror of the minimum rule, with the longer vector winning; equal lengths again
            ' return B.
            If A.Length > B.Length Then Return A Else Return B
        End Function
        Protected Overrides Function ColCol(A As System.Drawing.Color, B As System.Drawing.Color) As Object
            ' Brighter colour wins, and equal brightness returns B.
            If A.GetBrightness > B.GetBrightness Then Return A Else Return B
        End Function
    End Class
    Public Class Component_Extremes
        Inherits GH_Component
        Implements IGH_VariableParameterComponent

        Public Sub New()
            MyBase.New("极值", "Extrz", _
                       "找到一列值中的极值", _
                       "数学", "实用")
        End Sub
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.Extremes_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{37084B3F-2B66-4f3a-9737-80D0B0B7F0CB}")
            End Get
        End Property

        ''' <summary>
        ''' Both starting inputs are optional, so an empty input is skipped instead of stopping the
        ''' solve.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("A", "A", "要对照的值", GH_ParamAccess.item)
            pManager.AddGenericParameter("B", "B", "要对照的值", GH_ParamAccess.item)
            pManager.Param(0).Optional = True
            pManager.Param(1).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("最小值", "V-", "全部值中最低的", GH_ParamAccess.item)
            pManager.AddGenericParameter("最大值", "V+", "全部值中最高的", GH_ParamAccess.item)
        End Sub

        ''' <summary>
        ''' Set once the text-conversion warning has been shown, so that warning appears at most
        ''' once per solution rather than once per iteration. SolveInstance clears it on iteration
        ''' 0.
        ''' </summary>
        Private m_textcastwarning As Boolean = False
        ''' <summary>
        ''' Gathers one item from every input, skipping empty ones, and settles on a common type. It
        ''' then computes the minimum into V- and the maximum into V+ for that type. Any unsupported
        ''' or incompatible type ends the iteration with an error and no outputs.
        ''' </summary>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            If DA.Iteration = 0 Then m_textcastwarning = False
            ' Expect all the same type
            Dim d As New List(Of IGH_QuickCast)
            Dim t0 As GH_QuickCastType
            ' Loops over the current input count, because users can add or remove inputs at
            ' runtime.
            For i As Integer = 0 To Params.Input.Count - 1
                Dim qc As IGH_QuickCast = Nothing
                ' The return value is ignored: qc stays Nothing for an empty input, and the next
                ' line skips it.
                DA.GetData(Of IGH_QuickCast)(i, qc)
                If qc Is Nothing Then Continue For
                Dim t1 As GH_QuickCastType = qc.QC_Type

                ' Check for non-supported types
                If Not (t1 = GH_QuickCastType.bool Or _
                        t1 = GH_QuickCastType.int Or _
                        t1 = GH_QuickCastType.num Or _
                        t1 = GH_QuickCastType.text Or _
                        t1 = GH_QuickCastType.vec) Then
                    ' Leaves both outputs unset for this iteration, even if earlier inputs were
                    ' valid.
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "此电池只能来处理布尔值，整数，数值和向量")
                    Exit Sub
                End If

                ' The first accepted value fixes the starting type. Later values can widen t0
                ' through CompareTypes, which takes it ByRef. For example, inputs 3 and 2.5 start
                ' as int, widen to num, and give extremes 2.5 and 3.
                If d.Count = 0 Then t0 = t1
                ' For an incompatible pair, such as a vector with a number, CompareTypes has
                ' already added an error, so the iteration stops here.
                If Not CompareTypes(t0, t1) Then Exit Sub
                d.Add(qc)
            Next
            ' Every input was empty, so both outputs are explicitly set to Nothing.
            If d.Count = 0 Then
                DA.SetData(0, Nothing)
                DA.SetData(1, Nothing)
                Exit Sub
            End If
            ' Values are read through the QC accessor of the final type, so items collected before
            ' a widening step are converted at this point.
            Select Case t0
                Case GH_QuickCastType.bool
                    ' Minimum starts at True and drops to False on any False, while maximum starts
                    ' at False and rises to True on any True. So {True, False} gives False and
                    ' True.
                    Dim extr0 As Boolean = True
                    Dim extr1 As Boolean = False
                    For i As Integer = 0 To d.Count - 1
                        If d(i).QC_Bool Then extr1 = True Else extr0 = False
                    Next
                    DA.SetData(0, extr0)
                    DA.SetData(1, extr1)
                Case GH_QuickCastType.int
                    ' Seeds are the Integer extremes, so the first value replaces both. d is known
                    ' to be non-empty here.
                    Dim extr0 As Integer = Integer.MaxValue
                    Dim extr1 As Integer = Integer.MinValue
                    For i As Integer = 0 To d.Count - 1
                        Dim val As Integer = d(i).QC_Int
                        extr0 = Math.Min(extr0, val)
                        extr1 = Math.Max(extr1, val)
                    Next
                    DA.SetData(0, extr0)
                    DA.SetData(1, extr1)
                Case GH_QuickCastType.num
                    Dim extr0 As Double = Double.MaxValue
                    ' Double.MinValue is the most negative finite Double, so any finite value
                    ' replaces this seed.
                    Dim extr1 As Double = Double.MinValue
                    For i As Integer = 0 To d.Count - 1
                        Dim val As Double = d(i).QC_Num
                        extr0 = Math.Min(extr0, val)
                        extr1 = Math.Max(extr1, val)
                    Next
                    DA.SetData(0, extr0)
                    DA.SetData(1, extr1)
                Case GH_QuickCastType.text
                    ' Seeded from the first item, with the loop starting at 1. The VB string
                    ' operators order the text according to the Option Compare setting in effect.
                    Dim extr0 As String = d(0).QC_Text
                    Dim extr1 As String = d(0).QC_Text
                    For i As Integer = 1 To d.Count - 1
                        Dim val As String = d(i).QC_Text
                        If val < extr0 Then extr0 = val
                        If val > extr1 Then extr1 = val
                    Next
                    DA.SetData(0, extr0)
                    DA.SetData(1, extr1)
                Case GH_QuickCastType.vec
                    ' Vectors are ranked by length. The strict comparisons keep the first of
                    ' several vectors with equal length.
                    Dim extr0 As Vector3d = d(0).QC_Vec
                    Dim extr1 As Vector3d = d(0).QC_Vec
                    For i As Integer = 1 To d.Count - 1
                        Dim val As Vector3d = d(i).QC_Vec
                        If val.Length < extr0.Length Then extr0 = val
                        If val.Length > extr1.Length Then extr1 = val
                    Next
                    DA.SetData(0, extr0)
                    DA.SetData(1, extr1)
                Case Else
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "未被处理的类型")
            End Select
        End Sub

        ''' <summary>
        ''' This method should assign comply t0 with t1 or handle any non-supported
        ''' types appropriately.
        ''' </summary>
        Private Function CompareTypes(ByRef t0 As GH_QuickCastType, _
                                      ByVal t1 As GH_QuickCastType) _
                                        As Boolean
            ' No changes necessary
            If t0 = t1 Then Return True
            ' Something and text
            If t0 = GH_QuickCastType.text Or t1 = GH_QuickCastType.text Then
                ' Mixing text with any other type turns the whole set into text, and the warning
                ' is added only the first time in a solution.
                If Not m_textcastwarning Then
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, _
                                         "由于你正在比较文本和非文本，全部数据将被视为文本")
                    m_textcastwarning = True
                End If
                t0 = GH_QuickCastType.text
                Return True
            End If
            ' Boolean and int
            If t0 = GH_QuickCastType.int And _
               t1 = GH_QuickCastType.bool Then
                ' The remaining rules widen along bool, then int, then num: if t0 is already the
                ' wider type it stays, otherwise it is raised to t1. Input order therefore does
                ' not change the final type.
                Return True
            End If
            If t0 = GH_QuickCastType.bool And _
               t1 = GH_QuickCastType.int Then
                t0 = GH_QuickCastType.int
                Return True
            End If
            ' Boolean and number
            If t0 = GH_QuickCastType.num And _
               t1 = GH_QuickCastType.bool Then
                Return True
            End If
            If t0 = GH_QuickCastType.bool And _
               t1 = GH_QuickCastType.num Then
                t0 = GH_QuickCastType.num
                Return True
            End If
            ' Integer and number
            If t0 = GH_QuickCastType.num And _
               t1 = GH_QuickCastType.int Then
                Return True
            End If
            If t0 = GH_QuickCastType.int And _
               t1 = GH_QuickCastType.num Then
                t0 = GH_QuickCastType.num
                Return True
            End If
            ' Unknown / not handled
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "极值只能计算相似类型的数据项")
            ' Any other mix, such as vec with num or bool, reports an error and returns False,
            ' which makes SolveInstance stop.
            Return False
        End Function

        ''' <summary>
        ''' Inputs may be inserted at any position, but the two outputs are fixed.
        ''' </summary>
        Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
            If side = GH_ParameterSide.Output Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
            If side = GH_ParameterSide.Output Then
                Return False
            ElseIf Me.Params.Input.Count <= 1 Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            Dim p As New Param_GenericObject
            Dim list As New List(Of String)
            For Each param As IGH_Param In Me.Params.Input
                list.Add(param.NickName)
            Next
            ' Gives the new input a letter nickname that does not clash with the existing inputs.
            ' VariableParameterMaintenance later copies it into Name.
            p.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", list)
            Return p
        End Function
        Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            ' Nothing needs cleaning up when an input is removed.
            Return True
        End Function
        ''' <summary>
        ''' Run after inputs change, so that added inputs get a readable name and description, and
        ''' are optional like the two originals.
        ''' </summary>
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For Each param As IGH_Param In Me.Params.Input
                param.Name = param.NickName
                param.Description = "要对照的值"
                param.Optional = True
            Next
        End Sub

    End Class

End Namespace
