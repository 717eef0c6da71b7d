' Divides a curve into N equal-length spans and outputs a frame and the parameter at each division
' point, curve ends included. Each parameter from DivideByCount gets the curvature frame from
' FrameAt or, where that fails, a plane built from the tangent and a world reference axis. Both
' branches add to both lists, so frames and parameters always keep the same length and order as
' the division parameters.
Imports System
Imports System.Collections.Generic
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_CurveFrames
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
        MyBase.New("曲线多框架", "框架", "生成数个等距的曲线框架。", "曲线", "分隔")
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
        pManager.AddPlaneParameter("框架", "F", "曲线框架", GH_ParamAccess.list)
        pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim crv As Curve = Nothing
        Dim num As Integer = -1
        ' N must be positive; for N of zero or less, or a missing input, no outputs are set.
        If DA.GetData(0, crv) AndAlso DA.GetData(1, num) AndAlso num > 0 Then
            ' With ends included, an open curve and N = 10 give 11 parameters, while a closed
            ' curve gives 10 because its end coincides with its start.
            Dim ts() As Double = crv.DivideByCount(num, True)
            If ts IsNot Nothing Then
                Dim planes As New List(Of Plane)()
                Dim params As New List(Of Double)()
                For Each t As Double In ts
                    Dim pln As Plane
                    ' The parameter is added only together with its plane, which keeps index i of
                    ' both outputs describing the same point.
                    If crv.FrameAt(t, pln) Then
                        planes.Add(pln)
                        params.Add(t)
                    Else
                        Dim tan As Vector3d = crv.TangentAt(t)
                        Dim y As New Vector3d(0, 0, 1)
                        ' This test checks for a tangent parallel or antiparallel to world Z.
                        ' Such a tangent switches the reference to world X.
                        If tan.IsParallelTo(y) <> 0 Then
                            y = New Vector3d(1, 0, 0)
                        End If
                        ' The cross product is already perpendicular to the tangent, so once
                        ' unitized it serves directly as the plane's Y axis.
                        y = Vector3d.CrossProduct(tan, y)
                        y.Unitize()
                        Dim newPlane As New Plane(crv.PointAt(t), tan, y)
                        planes.Add(newPlane)
                        params.Add(t)
                    End If
                Next
                ' If DivideByCount returned Nothing, neither output is set.
                DA.SetDataList(0, planes)
                DA.SetDataList(1, params)
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.CurveFrames_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{0E94542A-2E46-4793-9F98-2200B06B28F4}")
        End Get
    End Property

End Class
End Namespace
