' Grasshopper component that returns an upper-case and a lower-case copy of one text, using the
' casing rules of a chosen culture. The culture input defaults to the invariant culture, so
' leaving it unconnected gives culture-neutral casing. Both outputs come from the same text and
' culture in a single solve.
Imports System.Drawing
Imports System.Globalization
Imports Grasshopper.Kernel

Namespace StringComponents
    Public Class Component_Casing
        Inherits GH_Component

        Public Sub New()
            MyBase.New("文本大小写", "大小写", "更改一段文本的大小写", "集合", "文本")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.secondary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringCasing_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{B1991128-8BF1-4DEA-8497-4B7188A64E9D}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要修改的文本", GH_ParamAccess.item)
            pManager.AddCultureParameter("文化", "C", "文本大小写的文化规则", GH_ParamAccess.item, CultureInfo.InvariantCulture)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddTextParameter("大写", "U", "T的大写字母表示", GH_ParamAccess.item)
            pManager.AddTextParameter("小写", "L", "T的小写字母表示", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim t As String = Nothing
            Dim c As CultureInfo = Nothing
            ' A missing or null text ends the solve with no outputs set, so ToUpper and ToLower
            ' are never called on Nothing.
            If (Not DA.GetData(0, t)) OrElse (t Is Nothing) Then Return
            If (Not DA.GetData(1, c)) Then Return

            ' The culture matters only for letters whose casing differs by language; with the
            ' invariant default the results equal ToUpperInvariant and ToLowerInvariant.
            DA.SetData(0, t.ToUpper(c))
            DA.SetData(1, t.ToLower(c))
        End Sub
    End Class
End Namespace
