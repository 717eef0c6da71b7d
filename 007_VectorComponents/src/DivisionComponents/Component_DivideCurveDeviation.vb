' Divides a curve into N equal-length spans with DivideByCount and measures, for each span, the
' largest distance between the curve and the straight chord joining the span's ends. SolveInstance
' turns each pair of consecutive parameters into a Segment, which computes its end points and
' deviation when constructed. It then outputs the division points, the tangents, the parameters
' and one deviation per segment.
Imports System
Imports System.Collections.Generic
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_DivideCurveDeviation
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
        MyBase.New("Divide By Deviation", "DivideDev", "Divide a curve into segments with equal deviation", "曲线", "分隔")
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        ' The creation-time init code is routed to input 1, the count N.
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
        pManager.AddIntegerParameter("总数", "N", "分段数", GH_ParamAccess.item, 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.list)
        pManager.AddVectorParameter("切向", "T", "分隔点处的切向量", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
        pManager.AddNumberParameter("偏差", "d", "Maximum deviation from segment to curve", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim curve As Curve = Nothing
        Dim count As Integer = -1

        If DA.GetData(0, curve) AndAlso DA.GetData(1, count) Then
            ' At least two divisions are required; smaller counts stop with an error before any
            ' division is attempted.
            If count < 2 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Count must be larger than one")
                Return
            End If
            Dim cs() As Double = curve.DivideByCount(count, True)
            If cs Is Nothing Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be divided")
                Return
            End If
            ' One segment spans each pair of consecutive parameters, so n parameters give n - 1
            ' segments.
            Dim segments As New List(Of Segment)(cs.Length)
            For i As Integer = 0 To cs.Length - 2
                segments.Add(New Segment(curve, cs(i), cs(i + 1)))
            Next
            Dim ptList As New List(Of Point3d)()
            Dim vecList As New List(Of Vector3d)()
            Dim lenList As New List(Of Double)()
            Dim devList As New List(Of Double)()
            ' Each segment contributes its start point, tangent, start parameter and deviation,
            ' and the final end is appended after the loop. P, T and t therefore have one more
            ' item than d; for example, an open curve with N = 4 gives 5 parameters and 4
            ' segments, so 5 points and 4 deviations.
            For Each seg As Segment In segments
                ptList.Add(seg.Point0)
                vecList.Add(curve.TangentAt(seg.Parameter0))
                ' lenList holds curve parameters, not lengths, and feeds output t.
                lenList.Add(seg.Parameter0)
                devList.Add(seg.Distance)
            Next
            ' The last segment's end closes the point, tangent and parameter lists; it has no
            ' deviation entry of its own.
            ptList.Add(segments(segments.Count - 1).Point1)
            vecList.Add(curve.TangentAt(segments(segments.Count - 1).Parameter1))
            lenList.Add(segments(segments.Count - 1).Parameter1)
            DA.SetDataList(0, ptList)
            DA.SetDataList(1, vecList)
            DA.SetDataList(2, lenList)
            DA.SetDataList(3, devList)
        End If
    End Sub

    ''' <summary>
    ''' A chord between the curve points at t0 and t1. Distance is the maximum distance that
    ''' GetDistancesBetweenCurves reports between base from t0 to t1 and that chord, at 1e-4
    ''' tolerance. The minimum values and all parameters are discarded.
    ''' </summary>
    Private Class Segment
        ''' <summary>
        ''' The two parameters bound the segment on the curve, and Point0 and Point1 are the curve
        ''' points there, which are also the chord ends.
        ''' </summary>
        Public ReadOnly Parameter0 As Double, Parameter1 As Double
        Public ReadOnly Point0 As Point3d, Point1 As Point3d
        Public ReadOnly Distance As Double

        ''' <summary>
        ''' All fields are computed here and are ReadOnly, so a Segment does not change after it is
        ''' built.
        ''' </summary>
        Public Sub New(base As Curve, t0 As Double, t1 As Double)
            Me.Parameter0 = t0
            Me.Parameter1 = t1
            Me.Point0 = base.PointAt(t0)
            Me.Point1 = base.PointAt(t1)
            Dim line As New LineCurve(Me.Point0, Me.Point1)
            Dim tolerance As Double = 0.0001
            Dim max As Double = 0.0

            Dim maxParameter0 As Double = 0.0
            Dim maxParameter1 As Double = 0.0
            Dim min As Double = 0.0
            Dim minParameter0 As Double = 0.0
            Dim minParameter1 As Double = 0.0

            ' Trim(t0, t1) extracts the piece of base between the two parameters, and that piece
            ' is compared against the straight chord; only max is stored.
            Curve.GetDistancesBetweenCurves(base.Trim(t0, t1), line, tolerance, max, maxParameter0,
                                            maxParameter1, min, minParameter0, minParameter1)
            Me.Distance = max
        End Sub
    End Class
    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Hidden exposure keeps this component off the toolbar panels.
            Return GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            ' No icon is supplied for this component.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{6E9C0577-AE4A-4B21-8880-0EC3DAF3EB4D}")
        End Get
    End Property

End Class
End Namespace
