' Takes the real cube root of numbers, negatives included, and reuses the number routine for each
' coordinate of a point or vector and each end of an interval. Complex input goes through
' Complex.Power instead and skips the sign handling.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncCubeRoot
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("立方根", "Cbrt", "计算一个值的立方根。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{5B0BE57A-31F5-4446-A11A-AE0D348BCA90}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.CubeRoot_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Zero returns the Integer 0, so a zero input yields an Integer while every other
            ' input yields a Double.
            If x = 0 Then Return 0
            ' Math.Pow returns NaN for a negative base with a fractional exponent, so the root of
            ' the magnitude is taken and then negated. -8 gives -2 up to rounding, since 1/3 is
            ' not exact in Double.
            If x < 0 Then Return -Math.Pow(-x, CDbl(1 / 3))

            Return Math.Pow(x, CDbl(1 / 3))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' As in Func_Int, zero comes back as a boxed Integer 0; the callers below convert it
            ' to Double on assignment.
            If x = 0 Then Return 0
            If x < 0 Then Return -Math.Pow(-x, CDbl(1 / 3))

            Return Math.Pow(x, CDbl(1 / 3))
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' The exponent is 1/3 + 0i, applied without the sign trick used for real numbers.
            Return x.Power(New Complex(CDbl(1 / 3), 0))
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate passes through Func_Num, so negative coordinates get real roots:
            ' (-27, 0, 8) maps to about (-3, 0, 2).
            Dim x As Double = Func_Num(p.X)
            Dim y As Double = Func_Num(p.Y)
            Dim z As Double = Func_Num(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Func_Num(p.X)
            Dim y As Double = Func_Num(p.Y)
            Dim z As Double = Func_Num(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            Dim domainStart As Double = Func_Num(x.T0)
            Dim domainEnd As Double = Func_Num(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
