' Hidden component that returns upper- and lower-case copies of one text using invariant casing
' rules only, with no culture input. It has its own GUID, so it is a separate component type from
' the culture-aware casing component.
Imports System.Drawing
Imports Grasshopper.Kernel

Namespace StringComponents
    Public Class Component_Casing_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New("文本大小写", "大小写", "更改一段文本的大小写", "集合", "文本")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' Hidden exposure keeps it off the toolbar, but instances already placed in a
                ' document still load and solve.
                Return GH_Exposure.hidden
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringCasing_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{BDD2A14A-1302-4152-A484-7198716D1A11}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要在其上操作的文本", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("大写", "U", "Upper case representation of S", GH_ParamAccess.item)
            pManager.AddTextParameter("小写", "L", "Lower case representation of S", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim t As String = Nothing
            ' A failed read or a null text leaves both outputs unset instead of throwing on the
            ' casing calls.
            If (Not DA.GetData(0, t)) Then Return
            If (t Is Nothing) Then Return
            DA.SetData(0, t.ToUpperInvariant())
            DA.SetData(1, t.ToLowerInvariant())
        End Sub
    End Class
End Namespace
