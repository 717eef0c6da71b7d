Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_Split
    ''' </summary>
    Public Class Component_SplitList
        Inherits GH_Component
        Implements IGH_InitCodeAware
        ''' <summary>
        ''' Splits the list into items before index i and items from i on.
        ''' </summary>
        Public Sub New()
            MyBase.New("分割列表", "Split", "将列表分割为独立的部分。", "集合", "列表")
        End Sub
        ''' <summary>
        ''' Init code goes to input 1, the split index.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "i", "分割索引", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表A", "A", "(i)之前的项", GH_ParamAccess.list)
            pManager.AddGenericParameter("列表B", "B", "(i)及其之后的项", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim Index As Integer

            If DA.GetData(1, Index) Then

                Dim _List As New List(Of IGH_Goo)
                ' An empty list converts to False, so neither output is set.
                If DA.GetDataList(0, _List) AndAlso
                  _List.Count() Then

                    Dim _ListA As New List(Of IGH_Goo)
                    Dim _ListB As New List(Of IGH_Goo)
                    ' Example with 8 items and Index 5: A gets items 0..4 and B gets items 5..7.
                    ' An Index of 0 or below puts everything in B, and an Index at or past the
                    ' count puts everything in A. Neither case is clamped or warned about.
                    For i As Integer = 0 To _List.Count - 1
                        If i < Index Then
                            _ListA.Add(_List(i))
                        Else
                            _ListB.Add(_List(i))
                        End If
                    Next

                    DA.SetDataList(0, _ListA)
                    DA.SetDataList(1, _ListB)
                End If
            End If

        End Sub
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ListSplit_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{9AB93E1A-EBDF-4090-9296-B000CFF7B202}")
            End Get
        End Property
        ''' <summary>
        ''' Help text is the component description followed by HTML explanation and example.
        ''' </summary>
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description & "列表中的元素被通过其索引来标识。第一个元素存储在索引零，第二个元素存储在索引一，依此类推。此电池将列表于指定索引处分割为两个部分。索引指示第二个列表中的第一个项。<BR><BR>" & _
                    vbCrLf & "一个分割操作的案例。输入：<BR><BR>" & _
                    vbCrLf & "列表={<i>A,B,C,D,E,F,G,H</i>} <BR>" & _
                    vbCrLf & "分割索引=5<BR><BR>" & _
                    vbCrLf & "输出:<BR><BR>" & _
                    vbCrLf & "列表A={<i>A,B,C,D,E</i>}<BR>" & _
                    vbCrLf & "列表B={<i>F,G,H</i>}"
            End Get
        End Property
    End Class
End Namespace
