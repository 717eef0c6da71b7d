Imports System
Imports System.Collections.Generic
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace DivisionComponents
Public Class Component_DivideCurveDistance
    Inherits GH_Component
    Implements IGH_InitCodeAware

    #Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the DivideCurveDistance class.
    ''' </summary>
    Public Sub New()
        MyBase.New("分隔距离", "DivDist", "用点间的预设距离来分隔曲线", "曲线", "分隔")
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    #End Region

    #Region "Override methods"

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
        pManager.AddNumberParameter("距离", "D", "点间的距离", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.list)
        pManager.AddVectorParameter("切向", "T", "分隔点处的切向量", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="access">The access object is used to retrieve from inputs and store in outputs.</param>
    Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)

        Dim curve As Curve = Nothing
        Dim distance As Double = Double.NaN
        If access.GetData(0, curve) AndAlso access.GetData(1, distance) AndAlso RhinoMath.IsValidDouble(distance) Then
            Dim docTol As Double = GH_Component.DocumentTolerance()
            ' Distances below the document tolerance are rejected.
            If distance < docTol Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "分隔距离太短")
                Return
            End If

            Dim crvdom As Interval = curve.Domain
            Dim points As New List(Of GH_Point)()
            Dim tans As New List(Of GH_Vector)()
            Dim ts As New List(Of GH_Number)()
            ' The domain start is always the first output point.
            points.Add(New GH_Point(curve.PointAt(crvdom.T0)))
            tans.Add(New GH_Vector(curve.TangentAt(crvdom.T0)))
            ts.Add(New GH_Number(crvdom.T0))

            ' The intersection tolerance is 1% of the document tolerance, capped at 1e-7. For
            ' example, a document tolerance of 0.01 gives min(0.0001, 1e-7) = 1e-7.
            Dim tol As Double = System.Math.Min(docTol * 0.01, 0.0000001)

            ' Each pass centres a sphere of radius distance at the last accepted point, crvdom.T0.
            ' It then intersects the sphere with the remaining domain only. Spacing is therefore
            ' straight-line distance, not arc length.
            Do
                Dim base_sphere As New Sphere(curve.PointAt(crvdom.T0), distance)
                Dim base_srf As Surface = base_sphere.ToNurbsSurface()
                Dim events As CurveIntersections = Intersection.CurveSurface(curve, crvdom, base_srf, tol, tol)
                If events Is Nothing OrElse events.Count = 0 Then
                    'if can't find an intersection, don't just bail
                    'the case of a curve that is shorter than the prescribed distance will fail as well
                    Dim t As Double = crvdom.Max
                    Dim p As Point3d = curve.PointAtEnd
                    Dim tmpGH As Vector3d = curve.TangentAtEnd
                    ' The curve end is added only if it lies at least distance minus 2*tol from
                    ' the last point. A shorter remainder is dropped.
                    If points.Last().Value.DistanceTo(p) >= distance - 2 * tol Then
                        points.Add(New GH_Point(p))
                        tans.Add(New GH_Vector(tmpGH))
                        ts.Add(New GH_Number(t))
                    End If
                    Exit Do
                End If
                Dim point As Double = events(0).ParameterA

                ' T0 must strictly advance, or the loop would repeat the same sphere forever. A
                ' second event is tried before the sequence stops.
                If point > crvdom.T0 + 1.0E-64 Then
                    crvdom.T0 = point
                Else 'fail if point didn't advance
                    If events.Count > 1 Then
                        point = events(1).ParameterA
                        If point > crvdom.T0 + 1.0E-64 Then
                            crvdom.T0 = point
                        Else
                            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "在第二次尝试中，一个距离分隔失败了。整个序列已终止。")
                            Exit Do
                        End If
                    Else
                        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "在第一次尝试中，一个距离分隔失败了。整个序列已终止。")
                        Exit Do
                    End If
                End If

                Dim pt As Point3d = curve.PointAt(point)
                Dim tan As Vector3d = curve.TangentAt(point)

                points.Add(New GH_Point(pt))
                tans.Add(New GH_Vector(tan))
                ts.Add(New GH_Number(point))
                ' A chord is never longer than its arc. Once the remaining arc is shorter than
                ' distance minus 2*tol, no further point can be reached.
                If curve.GetLength(crvdom) < distance - 2 * tol Then
                    Exit Do
                End If
            Loop
            access.SetDataList(0, points)
            access.SetDataList(1, tans)
            access.SetDataList(2, ts)
        End If
    End Sub

    ''' <summary>
    ''' Gets the exposure of this component
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    ''' <summary>
    ''' Gets the Guid of this component
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{1E531C08-9C80-46d6-8850-1B50D1DAE69F}")
        End Get
    End Property

    ''' <summary>
    ''' Gets an image that represents this component
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.DivideDistance_24x24
        End Get
    End Property

    #End Region

End Class
End Namespace
