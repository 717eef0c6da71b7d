' Component that joins a list of text fragments into one string, with an optional separator
' between items. Each solve takes the whole list at once, and init code typed on the canvas sets
' the separator.
Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_TextJoin
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("文本组合", "组合", "将一组文本碎片的组合成一个", "集合", "文本")
        End Sub

        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.JoinStrings_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{1274D51A-81E6-4ccf-AD1F-0EDF4C769CAC}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要组合的文本碎片", GH_ParamAccess.list)
            pManager.AddTextParameter("组合", "J", "碎片分隔符。", GH_ParamAccess.item)
            pManager.Param(1).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "R", "产生的文本", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim t As New List(Of String)
            Dim j As String = Nothing

            If (Not DA.GetDataList(0, t)) Then Return
            ' The separator input is optional; if it supplies nothing, j stays Nothing and is
            ' replaced by an empty string below.
            DA.GetData(1, j)

            ' An empty list produces no result rather than an empty string.
            If (t.Count = 0) Then Return

            If (j Is Nothing) Then j = String.Empty

            ' String.Join places j only between items, so ["a","b","c"] with "," gives "a,b,c";
            ' any null items in the list are joined as empty.
            DA.SetData(0, String.Join(j, t.ToArray()))
        End Sub
    End Class
End Namespace
