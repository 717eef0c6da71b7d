' Divides a one-dimensional interval into a given number of equal, touching segments.
' SolveInstance reads the interval and the count. It computes each segment's start and end as
' fractions of the whole, mapped through ParameterAt. The segments go to output 0 in order from
' the interval's start to its end.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System.Drawing
Imports Grasshopper.Kernel.Types

Namespace DomainComponents
Public Class Component_DivideInterval
    Inherits GH_Component

    Public Sub New()
        MyBase.New("分隔区间", "Div", "将一个区间分隔成相同的分段。", "数学", "区间")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddIntervalParameter("区间", "I", "基准区间", GH_ParamAccess.item, New Rhino.Geometry.Interval(0.0, 1.0))
        pManager.AddIntegerParameter("总数", "C", "分段数", GH_ParamAccess.item, 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddIntervalParameter("分段", "S", "分隔分段", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        Dim domain As Rhino.Geometry.Interval
        Dim N As Integer

        If Not DA.GetData(0, domain) Then Return
        If Not DA.GetData(1, N) Then Return
        If Not domain.IsValid Then Return
        ' A count under 1 would give no segments and divide by zero below, so the solve stops with
        ' no output.
        If N < 1 Then Return

        Dim count As Integer = N
        Dim S As New List(Of GH_Interval)

        For i As Integer = 1 To count
            ' Each fraction is built from the index, so segment i ends on exactly the value where
            ' segment i + 1 starts.
            Dim t0 As Double = CDbl(i - 1) / CDbl(count)
            Dim t1 As Double = CDbl(i) / CDbl(count)

            ' With the default domain 0 to 1 and a count of 10, i = 3 gives fractions 0.2 and 0.3
            ' and the segment 0.2 to 0.3. A decreasing interval gives decreasing segments in the
            ' same order.
            Dim s0 As Double = domain.ParameterAt(t0)
            Dim s1 As Double = domain.ParameterAt(t1)

            S.Add(New GH_Interval(New Rhino.Geometry.Interval(s0, s1)))
        Next

        DA.SetDataList(0, S)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary + GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.DivideInterval_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{75EF4190-91A2-42d9-A245-32A7162B0384}")
        End Get
    End Property
End Class
End Namespace
