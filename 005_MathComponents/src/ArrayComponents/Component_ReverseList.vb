Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' ud_Reverse
    ''' </summary>
    Public Class Component_ReverseList
        Inherits GH_Component
        Public Sub New()
            MyBase.New("反转列表", "Rev", "反转列表的顺序。", "集合", "列表")
            ' Hides the component's preview.
            Me.Hidden = True
        End Sub
        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("列表", "L", "已反转的列表。", GH_ParamAccess.list)
        End Sub
        ''' <summary>
        ''' Reverses the fetched list in place and sends it out. An item at index i moves to N - i,
        ''' where N is the last index; with 8 items, index 0 moves to 7 and index 7 moves to 0.
        ''' </summary>
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim _List As New List(Of IGH_Goo)
            If DA.GetDataList(0, _List) Then
                _List.Reverse()
                DA.SetDataList(0, _List)
            End If
        End Sub
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.ListReverse_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{6EC97EA8-C559-47a2-8D0F-CE80C794D1F4}")
            End Get
        End Property
        ''' <summary>
        ''' Help text is the component description followed by HTML-formatted explanation and
        ''' example.
        ''' </summary>
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description & "每个元素的新索引将是<i>N-i</i>，其中<i>N</i>是列表中最大的索引，而<i>i</i>是元素的旧索引。<BR><BR>" & _
                    vbCrLf & "一个反转操作的案例。输入：<BR><BR>" & _
                    vbCrLf & "列表={<i>A,B,C,D,E,F,G,H</i>} <BR><BR>" & _
                    vbCrLf & "输出：<BR><BR>" & _
                    vbCrLf & "列表={<i>H,G,F,E,D,C,B,A</i>}"
            End Get
        End Property
    End Class
End Namespace
