' Arc-sine component built on AbstractGenericFunction. The integer, point, vector and interval
' hooks all reuse Func_Num, which clamps inputs lying within 0.001 outside [-1, 1] before calling
' Math.Asin. Complex input uses Complex.ASin, and compound values are mapped one coordinate at a
' time.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncASin
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("反正弦", "ASin", "计算其正弦值为指定值的角度。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            ' Must follow the base registration so that pManager(0) exists; the cast fails if that
            ' input is not a Param_GenericObject.
            DirectCast(pManager(0), Parameters.Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{CC15BA56-FAE7-4f05-B599-CB7C43B60E11}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ArcSine_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Double
            ' An input of -1.0009 is treated as -1 and gives -π/2, while -1.01 reaches Math.Asin
            ' and gives NaN.
            If (x < -1.0#) AndAlso (Math.Abs(-1.0# - x) < 0.001) Then
                result = Math.Asin(-1.0#)
            Else
                If (x > 1.0#) AndAlso (Math.Abs(x - 1.0#) < 0.001) Then
                    result = Math.Asin(1.0#)
                Else
                    result = Math.Asin(x)
                End If
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.ASin()
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Return New Point3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Both ends are mapped independently, so (-1, 1) becomes (-π/2, π/2); the order of the
            ' ends is kept because arcsine is increasing.
            Return New Interval(CDbl(Func_Num(x.T0)), CDbl(Func_Num(x.T1)))
        End Function
    End Class
End Namespace
