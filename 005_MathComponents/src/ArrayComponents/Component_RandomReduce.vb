Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_RandomReduce
    ''' </summary>
    Public Class Component_RandomReduce
        Inherits GH_Component
        Implements IGH_InitCodeAware
        ''' <summary>
        ''' Removes R randomly chosen items and keeps the survivors in their original order. The
        ''' seed S makes the choice repeatable.
        ''' </summary>
        Public Sub New()
            MyBase.New("随机缩减", "Reduce", "从列表中随机移除N项", "集合", "序列")
        End Sub
        ''' <summary>
        ''' Init code goes to input 1, the number of items to remove.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.RandomReduce_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{455925FD-23FF-4e57-A0E7-913A4165E659}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要缩减的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("缩减", "R", "要移除的项数", GH_ParamAccess.item)
            pManager.AddIntegerParameter("种子", "S", "随机生成器种子值", GH_ParamAccess.item, 1)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "已缩减的列表", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim _List As New List(Of IGH_Goo)
            Dim _Reduce As Integer
            Dim _Seed As Integer
            If DA.GetDataList(0, _List) AndAlso
              DA.GetData(1, _Reduce) AndAlso
              DA.GetData(2, _Seed) Then

                ' A negative count is an error and produces no output.
                If _Reduce < 0 Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "缩减数不能为负数")
                    Exit Sub
                End If

                ' Removing zero items returns the list unchanged and skips the random work.
                If _Reduce = 0 Then
                    DA.SetDataList(0, _List)
                    Exit Sub
                End If

                ' When R is at least the list length, `_DestCount` is zero or below and no output
                ' is set at all.
                Dim _DestCount As Integer = _List.Count - _Reduce
                If _DestCount > 0 Then
                    ' A fixed seed gives the same survivors for the same list length and R on
                    ' every solve.
                    Dim _Random As New Random(_Seed)
                    Dim _RandomRanks(_List.Count - 1) As Integer
                    Dim _RandomSource(_List.Count - 1) As Integer
                    For i As Integer = 0 To _List.Count - 1
                        _RandomRanks(i) = _Random.Next
                        _RandomSource(i) = i
                    Next
                    ' Sorting the random ranks reorders the index array with them, which shuffles
                    ' the indices 0..n-1.
                    System.Array.Sort(_RandomRanks, _RandomSource)
                    ' Only the first `_DestCount` shuffled indices are kept, then sorted ascending
                    ' so the output follows input order. Example: 5 items with R = 2 keep 3
                    ' indices; shuffled 4, 0, 2 become 0, 2, 4, and the result is items 0, 2 and
                    ' 4.
                    System.Array.Sort(_RandomSource, 0, _DestCount)
                    Dim _NewList As New List(Of IGH_Goo)(_DestCount)
                    For i As Integer = 0 To _DestCount - 1
                        _NewList.Add(_List(_RandomSource(i)))
                    Next
                    DA.SetDataList(0, _NewList)
                End If
            End If
        End Sub
    End Class
End Namespace
