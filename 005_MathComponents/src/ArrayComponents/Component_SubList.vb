Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace ArrayComponents
    ''' <summary>
    ''' ud_SubList
    ''' </summary>
    Public Class Component_SubList
        Inherits GH_Component
        ''' <summary>
        ''' Copies the items whose indices run through an interval, in the interval's direction. It
        ''' also outputs the list index of each copied item.
        ''' </summary>
        Public Sub New()
            MyBase.New("子列表", "子集", "从列表中提取一个子集。", "集合", "列表")
        End Sub
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
            pManager.AddIntervalParameter("区间", "D", "要复制的索引的区间", GH_ParamAccess.item)
            pManager.AddBooleanParameter("换行", "W", "重新映射超出列区间的索引", GH_ParamAccess.item, True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表的子集", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "I", "子集项的索引", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim Domain As Interval
            Dim Wrap As Boolean
            If DA.GetData(1, Domain) AndAlso
               DA.GetData(2, Wrap) Then

                ' Convert.ToInt32 rounds halves to even, so a bound of 2.5 gives 2 and a bound of
                ' 3.5 gives 4.
                Dim iStart As Integer = Convert.ToInt32(Domain.T0)
                Dim iEnd As Integer = Convert.ToInt32(Domain.T1)
                Dim iDirection As Integer = 1
                ' A reversed interval walks backwards. Example: (5, 2) on A..H gives F, E, D, C.
                If iEnd < iStart Then
                    iDirection = -1
                End If

                Dim _List As New List(Of IGH_Goo)
                If DA.GetDataList(0, _List) Then

                    Dim _NewList As New List(Of IGH_Goo)
                    Dim _Set As New List(Of GH_Integer)
                    ' Both ends are included, so (2, 5) yields four items, C, D, E, F, with
                    ' indices 2, 3, 4, 5.
                    For i As Integer = iStart To iEnd Step iDirection

                        Dim wrappedIndex As Integer = i

                        ' Example with 8 items and the interval (6, 9): Wrap on gives G, H, A, B
                        ' with indices 6, 7, 0, 1. Wrap off skips 8 and 9 and gives G, H.
                        If Wrap Then
                            wrappedIndex = GH_MathUtil.WrapInteger(i, _List.Count)
                        ElseIf wrappedIndex < 0 OrElse
                               wrappedIndex >= _List.Count Then
                            Continue For
                        End If

                        _NewList.Add(_List(wrappedIndex))
                        _Set.Add(New GH_Integer(wrappedIndex))
                    Next

                    DA.SetDataList(0, _NewList)
                    DA.SetDataList(1, _Set)
                End If

            End If
        End Sub
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ListSubSet_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{B333FF42-93BD-406b-8E17-15780719B6EC}")
            End Get
        End Property
        ''' <summary>
        ''' Help text is the component description followed by HTML explanation and example.
        ''' </summary>
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description & "列表中的元素被通过其索引来标识。第一个元素存储在索引零，第二个元素存储在索引一，依此类推。该子集允许你将连续范围内的元素复制为新列表。<BR><BR>" & _
                    vbCrLf & "一个子集操作的例子。输入：<BR><BR>" & _
                    vbCrLf & "列表={<i>A,B,C,D,E,F,G,H</i>}<BR>" & _
                    vbCrLf & "子集区间=(2,5)<BR><BR>" & _
                    vbCrLf & "输出:<BR><BR>" & _
                    vbCrLf & "列表={<i>C,D,E,F</i>}"
            End Get
        End Property
    End Class
End Namespace
