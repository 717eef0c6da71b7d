' Splits a two-dimensional UV interval back into its {u} and {v} one-dimensional intervals.
' SolveInstance reads one 2D interval from input 0. It writes the U part to output 0 and the V
' part to output 1, mirroring the input order of the 2D interval constructor.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing

Namespace DomainComponents
Public Class Component_Deconstruct2DInterval
    Inherits GH_Component

    Public Sub New()
        MyBase.New("解构区间²", "DeDom2", "将二维区间解构为其组成部分", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddInterval2DParameter("区间", "I", "基准区间", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        ' The output order, U then V, must match the indices used in the SetData calls in
        ' SolveInstance.
        pManager.AddIntervalParameter("U部分", "U", "区间的{u}部分", GH_ParamAccess.item)
        pManager.AddIntervalParameter("V部分", "V", "区间的{v}部分", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim E As Types.GH_Interval2D = Nothing
        If Not DA.GetData(0, E) Then Return
        ' An invalid 2D interval ends the solve before either output is set, so both outputs stay
        ' empty together rather than only one being filled.
        If Not E.IsValid Then Return

        DA.SetData(0, E.Value.U)
        DA.SetData(1, E.Value.V)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.tertiary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Decompose2DInterval_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{F0ADFC96-B175-46a6-80C7-2B0EE17395C4}")
        End Get
    End Property
End Class
End Namespace
