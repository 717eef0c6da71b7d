' Builds a plane at one curve parameter whose X axis is the curve tangent flattened onto world XY
' and whose Y axis is world Z crossed with that X, so the frame always lies level whatever the
' slope of the curve. SolveInstance reads the curve and parameter, derives the axes and writes the
' single plane output.
Imports System
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace DivisionComponents
    Public Class Component_CurveFrameHorizontal
        Inherits GH_Component

        Public Sub New()
            MyBase.New("水平框架", "HFrame", "获取曲线上指定参数处的水平对齐框架。", "曲线", "分析")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item)
            pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("框架", "F", "{t}处的水平曲线框架", GH_ParamAccess.item)
        End Sub


        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iCurve As Curve = Nothing
            Dim iParam As Double = 0.0

            If Not DA.GetData(0, iCurve) Then Return
            If Not DA.GetData(1, iParam) Then Return

            ' NaN or infinite parameters end the solve with no output instead of evaluating the
            ' curve.
            If Not RhinoMath.IsValidDouble(iParam) Then Return


            Dim vTangent As Vector3d = iCurve.TangentAt(iParam)
            ' Zeroing Z projects the tangent onto world XY, so a vertical tangent such as (0,0,1)
            ' becomes the zero vector here.
            vTangent.Z = 0

            ' Unitize fails on that zero vector, and the frame then falls back to world X so a
            ' plane can still be built.
            If (vTangent.Unitize() = False OrElse vTangent.IsTiny(1.0E-32)) Then
                vTangent = Vector3d.XAxis
            End If

            ' For a unit horizontal X, Z × X is the horizontal vector a quarter turn
            ' counterclockwise seen from above, e.g. X=(1,0,0) gives (0,1,0), so the plane normal
            ' X × Y is world +Z.
            Dim vUp As Vector3d = Vector3d.CrossProduct(Vector3d.ZAxis, vTangent)
            ' Creates a plane with [t] as origin, tangent as x, and a [Z cross x]-y axis.
            Dim FrameHorizontal As New Plane(iCurve.PointAt(iParam), vTangent, vUp)

            DA.SetData(0, FrameHorizontal)
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property


        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Resources.CurveHorizontalFrame_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{C048AD76-FFCD-43b1-A007-4DD1B2373326}")
            End Get
        End Property
    End Class

End Namespace
