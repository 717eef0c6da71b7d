' Divides a two-dimensional UV interval into a grid of equal cells. SolveInstance reads the 2D
' domain and the segment counts along {u} and {v}. It loops over {u} outside and {v} inside, and
' uses ParameterAt to turn each pair of 0 to 1 fractions into real bounds. All cells go out as one
' flat list.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace DomainComponents
Public Class Component_Divide2DInterval
    Inherits GH_Component

    Public Sub New()
        MyBase.New("分隔区间²", "Divide", "将一个二维区间分隔成相同的分段。", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddInterval2DParameter("区间", "I", "基准区间", GH_ParamAccess.item)
        pManager.AddIntegerParameter("U总数", "U", "{u}向的分段数", GH_ParamAccess.item, 10)
        pManager.AddIntegerParameter("V总数", "V", "{v}向的分段数", GH_ParamAccess.item, 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddInterval2DParameter("分段", "S", "单个分段", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim domain As UVInterval = Nothing
        Dim Uc As Integer = -1
        Dim Vc As Integer = -1

        If Not DA.GetData(0, domain) Then Return
        If Not DA.GetData(1, Uc) Then Return
        If Not DA.GetData(2, Vc) Then Return
        If Not domain.IsValid Then Return
        ' A count below 1 would mean no segments, or a division by zero in the fraction steps
        ' below, so the solve ends without output.
        If Uc < 1 Or Vc < 1 Then Return

        Dim S As New List(Of UVInterval)

        For u As Integer = 1 To Uc
            ' Fractions are computed from the index instead of by adding a step again and again.
            ' So the end of one segment and the start of the next are the same value, and no
            ' rounding builds up.
            Dim ut0 As Double = CDbl(u - 1) / CDbl(Uc)
            Dim ut1 As Double = CDbl(u) / CDbl(Uc)

            ' ParameterAt maps a 0 to 1 fraction onto the interval; with U from 0 to 10 and Uc =
            ' 4, u = 2 gives fractions 0.25 and 0.5 and bounds 2.5 to 5.
            Dim us0 As Double = domain.U.ParameterAt(ut0)
            Dim us1 As Double = domain.U.ParameterAt(ut1)

            For v As Integer = 1 To Vc
                Dim vt0 As Double = CDbl(v - 1) / CDbl(Vc)
                Dim vt1 As Double = CDbl(v) / CDbl(Vc)

                Dim vs0 As Double = domain.V.ParameterAt(vt0)
                Dim vs1 As Double = domain.V.ParameterAt(vt1)

                ' Cells are added with {v} changing fastest, so the cell at zero-based {u} index a
                ' and {v} index b sits at list position a * Vc + b; Uc = Vc = 10 gives 100 cells.
                S.Add(New UVInterval(New Interval(us0, us1), New Interval(vs0, vs1)))
            Next
        Next

        DA.SetDataList(0, S)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.quarternary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Divide2DInterval_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{75AC008B-1BC2-4edd-B967-667D628B9D24}")
        End Get
    End Property
End Class
End Namespace
