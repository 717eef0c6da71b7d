Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_Shift
    ''' </summary>
    Public Class Component_ShiftList
        Inherits GH_Component
        Implements IGH_InitCodeAware

        ''' <summary>
        ''' Output position i takes the item at i + Offset. With Wrap off, positions whose source
        ''' falls outside the list are dropped.
        ''' </summary>
        Public Sub New()
            MyBase.New("移位列表", "移位", "偏移列表中的全部项。", "集合", "列表")
        End Sub

        ''' <summary>
        ''' Init code goes to input 1, the shift offset.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "要移位的列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("移位", "S", "移位偏移量", GH_ParamAccess.item, 1)
            pManager.AddBooleanParameter("换行", "W", "换行值", GH_ParamAccess.item, True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "已移位的列表", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim Offset As Integer
            Dim Wrap As Boolean
            ' Offset and Wrap are read before the list. If either is missing, nothing is output.
            If DA.GetData(1, Offset) AndAlso
               DA.GetData(2, Wrap) Then

                Dim _List As New List(Of IGH_Goo)
                ' An empty list converts to False here, so no output is set.
                If DA.GetDataList(0, _List) AndAlso
                  _List.Count() Then

                    Dim _NewList As New List(Of IGH_Goo)
                    For i As Integer = 0 To _List.Count - 1
                        Dim _new As Integer = i + Offset
                        ' WrapInteger folds the source index into 0..Count-1. When it comes back
                        ' unchanged, the source index was already in range.
                        Dim _wrapped As Integer = GH_MathUtil.WrapInteger(_new, _List.Count)

                        ' Example with A..F and Offset 2: Wrap on gives C, D, E, F, A, B, while
                        ' Wrap off gives C, D, E, F. With Offset -1 and Wrap off, position 0 is
                        ' dropped and the result is A..E.
                        If _new = _wrapped Then
                            'within range
                            _NewList.Add(_List(_wrapped))
                        Else
                            ' 超出范围
                            If Wrap Then
                                _NewList.Add(_List(_wrapped))
                            End If
                        End If
                    Next

                    DA.SetDataList(0, _NewList)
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
                Return My.Resources.ListShift_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{4FDFE351-6C07-47ce-9FB9-BE027FB62186}")
            End Get
        End Property
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description & "若移位偏移量是正的，则列表中的项会被向列表的末尾偏移(移动)。" _
                  & "若换行等于True，那么减少的项将被重新追加到前面<BR><BR>" & vbCrLf _
                  & "一个移位列表操作的例子。输入：<BR><BR>" & vbCrLf _
                  & "列表={<i>A,B,C,D,E,F</i>}<BR>" & vbCrLf _
                  & "偏移量=+2<BR>" & vbCrLf _
                  & "换行=True<BR><BR>" & vbCrLf _
                  & "输出:<BR><BR>" & vbCrLf _
                  & "列表={<i>E,F,A,B,C,D</i>}"
            End Get
        End Property
    End Class
End Namespace
