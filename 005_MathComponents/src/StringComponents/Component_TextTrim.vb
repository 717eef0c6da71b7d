' Component that removes whitespace from the start, the end, or both ends of a text, with each
' side switched by its own boolean input. Both switches default to True, so with only the text
' connected both ends are trimmed.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_TextTrim
        Inherits GH_Component

        Public Sub New()
            MyBase.New("文本切割", "Trim", "从一些文本的开头和结尾移除空格字符。", "集合", "文本")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.secondary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringTrim_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{E4CB7168-5E32-4c54-B425-5A31C6FD685A}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要分割的文本。", GH_ParamAccess.item)
            pManager.AddBooleanParameter("起始", "S", "切割起始处的空格。", GH_ParamAccess.item, True)
            pManager.AddBooleanParameter("末尾", "E", "切割末尾处的空格。", GH_ParamAccess.item, True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "R", "已切割的文本。", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim T As String = Nothing
            Dim S As Boolean = False
            Dim E As Boolean = False

            If Not DA.GetData(0, T) Then Return
            ' All three inputs must supply data; the default values cover unconnected switches.
            If Not DA.GetData(1, S) Then Return
            If Not DA.GetData(2, E) Then Return

            ' TrimStart and TrimEnd without arguments remove all Unicode whitespace, not only
            ' spaces. "  ab  " with S True and E False gives "ab  ".
            If S Then T = T.TrimStart()
            If E Then T = T.TrimEnd()
            DA.SetData(0, T)
        End Sub
    End Class
End Namespace
