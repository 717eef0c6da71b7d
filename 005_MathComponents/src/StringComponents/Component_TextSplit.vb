' Component that splits a text into fragments wherever any character of the separator input
' occurs. Each separator character acts as a delimiter on its own; the separator is not matched as
' a whole string.
Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_TextSplit
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("文本分割", "Split", "使用分隔符将一些文本分割为碎片", "集合", "文本")
        End Sub

        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            ' Init code typed on the canvas becomes the separator characters.
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringSplit_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{04887D01-504C-480e-B2A2-01EA19CC5922}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要分割的文本。", GH_ParamAccess.item)
            pManager.AddTextParameter("分隔符", "C", "分隔字符", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "R", "产生的文本碎片", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim T As String = Nothing
            Dim C As String = Nothing

            If Not DA.GetData(0, T) Then Return
            If Not DA.GetData(1, C) Then Return

            ' Every character of C is a separate delimiter, so C=", ;" splits on comma, space and
            ' semicolon alike.
            Dim separators As Char() = C.ToCharArray()
            ' StringSplitOptions.None keeps empty fragments, so "a,,b" split on "," gives "a", ""
            ' and "b".
            Dim res As String() = T.Split(separators, StringSplitOptions.None)

            DA.SetDataList(0, res)
        End Sub
    End Class
End Namespace
