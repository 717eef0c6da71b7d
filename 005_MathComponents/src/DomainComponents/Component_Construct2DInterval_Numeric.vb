' Builds a two-dimensional UV interval from four numbers: the lower and upper bounds along {u},
' then along {v}. SolveInstance reads inputs 0 to 3 in that order and pairs 0 and 1 into the {u}
' interval and 2 and 3 into the {v} interval. It writes the result to output 0. Its input order
' matches the output order of the numeric 2D deconstructor, so the two can be chained to rebuild
' an interval.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing

Namespace DomainComponents
Public Class Component_Construct2DInterval_Numeric
    Inherits GH_Component

    Public Sub New()
        MyBase.New("构造区间²", "Dom²Num", "从四个数值创建一个二维区间", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        ' The defaults give the unit square 0 to 1 by 0 to 1 when nothing is connected.
        pManager.AddNumberParameter("U最小", "U0", "{u}向的区间下限", GH_ParamAccess.item, 0.0)
        pManager.AddNumberParameter("U最大", "U1", "{u}向的区间上限", GH_ParamAccess.item, 1.0)
        pManager.AddNumberParameter("V最小", "V0", "{v}向的区间下限", GH_ParamAccess.item, 0.0)
        pManager.AddNumberParameter("V最大", "V1", "{v}向的区间上限", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddInterval2DParameter("2D区间", "I²", "{u}和{v}的二维数字区间", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim u0 As Types.GH_Number = Nothing
        Dim u1 As Types.GH_Number = Nothing
        Dim v0 As Types.GH_Number = Nothing
        Dim v1 As Types.GH_Number = Nothing

        If Not DA.GetData(0, u0) Then Return
        If Not DA.GetData(1, u1) Then Return
        If Not DA.GetData(2, v0) Then Return
        If Not DA.GetData(3, v1) Then Return

        ' Every number must be valid; any invalid one stops the solve silently and leaves the
        ' output empty.
        If Not u0.IsValid Then Return
        If Not u1.IsValid Then Return
        If Not v0.IsValid Then Return
        If Not v1.IsValid Then Return

        ' The bounds are passed in as given and are not sorted, so U0 = 5 and U1 = 2 give a {u}
        ' interval running from 5 down to 2 rather than an error.
        DA.SetData(0, New Types.UVInterval(New Rhino.Geometry.Interval(u0.Value, u1.Value), New Rhino.Geometry.Interval(v0.Value, v1.Value)))
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.tertiary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Compose2DIntervalNumeric_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{9083B87F-A98C-4e41-9591-077AE4220B19}")
        End Get
    End Property
End Class
End Namespace
