' Evaluates one curve at parameter t and outputs a plane there, preferring the curvature frame
' that FrameAt returns. When FrameAt fails, SolveInstance builds a fallback plane at the same
' curve point. The fallback's X axis is the tangent, and its Y axis is perpendicular to both the
' tangent and a world reference axis.
Imports System
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_CurveFrame
    Inherits GH_Component

    Public Sub New()
        MyBase.New("曲线框架", "框架", "获取曲线上指定参数处的曲率框架。", "曲线", "分析")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item)
        pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddPlaneParameter("框架", "F", "{t}处的曲线框架", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
        Dim curve As Curve = Nothing
        Dim t As Double = Double.NaN
        ' No output is set unless both inputs arrive and t is a valid double; IsValidDouble
        ' rejects NaN, infinities and Rhino's unset value.
        If iData.GetData(0, curve) AndAlso iData.GetData(1, t) AndAlso RhinoMath.IsValidDouble(t) Then
            Dim framet As Plane
            ' On success the curvature frame is returned at once, so the fallback below runs only
            ' when FrameAt reports failure.
            If curve.FrameAt(t, framet) Then
                iData.SetData(0, framet)
                Return
            End If

            Dim tangent As Vector3d = curve.TangentAt(t)
            Dim yaxis As New Vector3d(0, 0, 1)
            ' IsParallelTo returns nonzero for both parallel and antiparallel vectors, where a
            ' cross product with world Z would vanish, so world X becomes the reference instead.
            If tangent.IsParallelTo(yaxis) <> 0 Then
                yaxis = New Vector3d(1, 0, 0)
            End If
            ' Example: tangent (1,0,0) crossed with world Z gives (0,-1,0), so the fallback
            ' plane's normal points along -Z.
            yaxis = Vector3d.CrossProduct(tangent, yaxis)
            yaxis.Unitize()
            Dim newframe As New Plane(curve.PointAt(t), tangent, yaxis)
            iData.SetData(0, newframe)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.CurveFrame_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' This GUID identifies the component in saved definitions, so changing it breaks
            ' existing files.
            Return New Guid("{6B2A5853-07AA-4329-BA84-0A5D46B51DBD}")
        End Get
    End Property

End Class
End Namespace
