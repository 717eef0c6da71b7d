' Divides a curve into N equal-length segments and outputs a frame and the parameter at each
' division point. With alignment on, frames come from one GetPerpendicularFrames call over every
' parameter, and on closed curves the twist left between the first and last frame is spread over
' the frames. With alignment off, each frame is built on its own from point and tangent, so its
' turn about the tangent is not coordinated with its neighbours. SetInitCode routes typed init
' text to the count input.
Imports System
Imports System.Drawing
Imports Rhino
Imports Rhino.Geometry
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data

Imports Rhino.Geometry.Intersect


Namespace DivisionComponents
	Public Class Component_CurvePerpFrames
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("垂直多框架", "PFrames", "在曲线上生成数个等距的垂直框架。", "曲线", "分隔")
        End Sub

        ''' <summary>
        ''' Index 1 is the count input, so init text sets N.
        ''' </summary>
        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            Me.AssignInitCodeToInputParameter(1, code)
        End Sub

		Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
            pManager.AddIntegerParameter("总数", "N", "分段数", GH_ParamAccess.item, 10)
            pManager.AddBooleanParameter("对齐", "A", "对齐这些框架", GH_ParamAccess.item, True)


        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("框架", "F", "曲线框架", GH_ParamAccess.list)
            pManager.AddNumberParameter("参数", "t", "框架所在点处的参数值", GH_ParamAccess.list)
        End Sub

		Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iCurve As Curve = Nothing
            Dim iCount As Integer = 0
            Dim bAlign As Boolean = False

            If Not DA.GetData(0, iCurve) Then Return
            If Not DA.GetData(1, iCount) Then Return
            If Not DA.GetData(2, bAlign) Then Return

            ' Zero or negative counts end the solve with no output.
            If iCount <= 0 Then Return
            ' Passing True keeps the end parameters in the result.
            Dim ts() As Double = iCurve.DivideByCount(iCount, True)

            If ts Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线分隔失败")
                Return
            End If
            ' Parameters are written before any frame work, so the t output is filled even if
            ' frame solving fails below.
            DA.SetDataList(1, ts)

            If bAlign Then
                ' Perp frames. Align these.
                Dim PerpFrames() As Plane = iCurve.GetPerpendicularFrames(ts)
                If PerpFrames Is Nothing Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "垂直框架无法被解算")
                    Return
                End If

                If iCurve.IsClosed Then
                    ' align the first and last tangent
                    Dim F1 As Plane = PerpFrames(0)
                    Dim F2 As Plane = PerpFrames(PerpFrames.Length - 1)
                    ' Adding the last frame's X axis to the first origin and projecting onto the
                    ' first plane gives the in-plane part of that axis; unitizing makes it
                    ' comparable with the first X.
                    Dim T As Point3d = F1.Origin + F2.XAxis
                    Dim T2 As Vector3d = F1.ClosestPoint(T) - F1.Origin
                    T2.Unitize()

                    ' Squared chord length between the first X axis and the projected last X axis.
                    Dim dsq As Double = (F1.XAxis.X - T2.X) * (F1.XAxis.X - T2.X) +
                        (F1.XAxis.Y - T2.Y) * (F1.XAxis.Y - T2.Y) +
                        (F1.XAxis.Z - T2.Z) * (F1.XAxis.Z - T2.Z)

                    Dim dist As Double
                    dist = Math.Sqrt(dsq)
                    ' For unit vectors, a chord length d gives the angle as 2·asin(d/2). At 90
                    ' degrees d is √2 and asin(0.707) is 45 degrees, so the angle is 90. It takes
                    ' the sign of the turn from the last X axis to the first about the first Z axis.
                    Dim angle As Double = 2 * Math.Asin(0.5 * dist)
                    ' A negative triple product means the turn runs clockwise about the first Z
                    ' axis, so the angle is negated.
                    If Vector3d.CrossProduct(T2, F1.XAxis) * F1.ZAxis < 0 Then angle = -angle

                    ' Frame 0 stays fixed and frame i turns by i/n of the angle about its own Z
                    ' axis; with four frames and 90 degrees that is 0, 22.5, 45 and 67.5 degrees.
                    For i As Integer = 1 To PerpFrames.Length - 1
                        Dim amt As Double = i / (PerpFrames.Length)
                        PerpFrames(i).Rotate(amt * angle, PerpFrames(i).ZAxis, PerpFrames(i).Origin)
                    Next

                End If

                DA.SetDataList(0, PerpFrames)
            Else
                ' not aligned. Get the frames one by one and set them down.
                Dim Frames As New List(Of GH_Plane)

                For Each w As Double In ts
                    ' A plane built from origin and normal alone takes the tangent as its Z axis
                    ' and derives its in-plane axes from that normal only.
                    Frames.Add(New GH_Plane(New Plane(iCurve.PointAt(w), iCurve.TangentAt(w))))
                Next

                DA.SetDataList(0, Frames)
            End If



        End Sub


        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property


        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Resources.CurveFramesPerpendicular_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{983C7600-980C-44da-BC53-C804067F667F}")
            End Get
        End Property
    End Class
End Namespace
