' Breaks a two-dimensional UV interval into four numbers: the {u} start and end, then the {v}
' start and end. SolveInstance reads one 2D interval from input 0 and wraps each bound in a
' GH_Number. It writes them to outputs 0 through 3 in the order the numeric 2D constructor reads
' its inputs, so the two components can be chained to rebuild the interval.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing

Namespace DomainComponents
Public Class Component_Deconstruct2DInterval_Numeric
    Inherits GH_Component

    Public Sub New()
        MyBase.New("解构区间²", "DeDom2Num", "将二维区间解构为四个数值", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddInterval2DParameter("区间", "I", "基准区间", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("U最小", "U0", "{u}向的区间下限", GH_ParamAccess.item)
        pManager.AddNumberParameter("U最大", "U1", "{u}向的区间上限", GH_ParamAccess.item)
        pManager.AddNumberParameter("V最小", "V0", "{v}向的区间下限", GH_ParamAccess.item)
        pManager.AddNumberParameter("V最大", "V1", "{v}向的区间上限", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim E As Types.GH_Interval2D = Nothing
        If Not DA.GetData(0, E) Then Return
        ' An invalid input stops the solve before any output is written.
        If Not E.IsValid Then Return

        ' Each SetData index must match the order registered in RegisterOutputParams: U0, U1, V0,
        ' V1.
        DA.SetData(0, New Types.GH_Number(E.Value.U0))
        DA.SetData(1, New Types.GH_Number(E.Value.U1))
        DA.SetData(2, New Types.GH_Number(E.Value.V0))
        DA.SetData(3, New Types.GH_Number(E.Value.V1))
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.tertiary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Decompose2DIntervalNumeric_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{47C30F9D-B685-4d4d-9B20-5B60E48D5AF8}")
        End Get
    End Property
End Class
End Namespace
