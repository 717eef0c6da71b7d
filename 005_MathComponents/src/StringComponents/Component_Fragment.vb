' Component that extracts a substring from a text, given a zero-based start index and an optional
' character count. When no count is supplied, the rest of the text is copied; counts that run past
' the end are clamped to the remaining characters.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_Fragment
        Inherits GH_Component

        Public Sub New()
            MyBase.New("文本碎片", "碎片", "提取一些文本的碎片(子集)", "集合", "文本")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.secondary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.SubString_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{07E0811F-034A-4504-BCA0-2D03B2C46217}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要在其上操作的文本", GH_ParamAccess.item)
            pManager.AddIntegerParameter("起始", "i", "要复制的第一个字符的基于零的索引。", GH_ParamAccess.item)
            pManager.AddIntegerParameter("总数", "N", "(可选)要复制的字符数。若无连入，则剩余的都将被复制。", GH_ParamAccess.item)
            pManager.Param(2).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("碎片", "F", "产生的文本碎片", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim t As String = Nothing
            Dim i As Integer = -1
            ' -1 stands for "no count". If the optional input supplies nothing, N keeps this value
            ' and everything from the start index on is copied.
            Dim N As Integer = -1
            If (Not DA.GetData(0, t)) Then Return
            If (Not DA.GetData(1, i)) Then Return
            DA.GetData(2, N)

            If t Is Nothing Then Return
            If i < 0 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "起始索引必须等于或大于零")
                Return
            End If
            ' A start index at or past the end yields an empty fragment and a warning instead of
            ' an exception; i=5 on "hello" gives "".
            If i >= t.Length Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "开始索引超出文本结尾")
                DA.SetData(0, String.Empty)
                Return
            End If

            ' Any negative N, whether it is the default or was supplied, copies everything from i
            ' onward.
            If N < 0 Then
                DA.SetData(0, t.Substring(i))
            Else
                ' Clamping keeps Substring in range: "hello" with i=3 and N=10 gives N=2 and the
                ' fragment "lo".
                N = Math.Min(N, t.Length - i)
                DA.SetData(0, t.Substring(i, N))
            End If
        End Sub
    End Class
End Namespace
