' Combines two one-dimensional intervals into one two-dimensional UV interval. SolveInstance reads
' the {u} interval from input 0 and the {v} interval from input 1. It writes a single UVInterval
' to output 0, with {u} first and {v} second.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing

Namespace DomainComponents
Public Class Component_Construct2DInterval
    Inherits GH_Component

    Public Sub New()
        MyBase.New("构造区间²", "Dom²", "从两个单区间创建一个二维区间", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        ' Both inputs default to the unit interval 0 to 1, so an unconnected input still gives a
        ' valid domain in that direction.
        pManager.AddIntervalParameter("U区间", "U", "{u}向的区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0.0, 1.0))
        pManager.AddIntervalParameter("V区间", "V", "{v}向的区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0.0, 1.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddInterval2DParameter("2D区间", "I²", "{u}和{v}的二维数字区间", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim interval_u As Types.GH_Interval = Nothing
        Dim interval_v As Types.GH_Interval = Nothing
        If Not DA.GetData(0, interval_u) Then Return
        If Not DA.GetData(1, interval_v) Then Return
        ' A missing or invalid interval on either side ends the solve with no output and no
        ' runtime message.
        If Not interval_u.IsValid Then Return
        If Not interval_v.IsValid Then Return

        DA.SetData(0, New Types.UVInterval(interval_u.Value, interval_v.Value))
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.tertiary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Compose2DInterval_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' This GUID identifies the component type in saved definitions, so it must stay fixed
            ' once published.
            Return New Guid("{8555A743-36C1-42b8-ABCC-06D9CB94519F}")
        End Get
    End Property
End Class
End Namespace
