' Three element-wise components (negation, absolute value and reciprocal) that override the
' AbstractGenericFunction hooks for integers, numbers, complex values, points, vectors and
' intervals. Each hook works coordinate by coordinate and returns its result as Object. Only the
' reciprocal reports errors, adding a runtime error message whenever it meets a zero. Its point,
' vector and interval hooks reuse its number hook, so each zero coordinate triggers the message on
' its own.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class OperatorSign
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("负值", "Neg", "计算一个值的负值。", "数学", "运算符")
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{A3371040-E552-4bc8-B0FF-10A840258E88}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Negative_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Stays in integer arithmetic, so 5 gives the Integer -5.
            Return 0 - x
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return -x
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            ' Negates both parts, so 3 - 4i gives -3 + 4i.
            Return New Complex(-x.Real, -x.Imaginary)
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Return New Point3d(-p.X, -p.Y, -p.Z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(-p.X, -p.Y, -p.Z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Interval is a structure passed ByVal, so Reverse changes only the local copy. It
            ' swaps the ends, so (2, 5) comes back as (5, 2).
            x.Reverse()
            Return x
        End Function
    End Class

    Public Class OperatorAbsolute
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("绝对值", "Abs", "计算一个值的绝对值。", "数学", "运算符")
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{28124995-CF99-4298-B6F4-C75A8E379F18}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Absolute_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Math.Abs(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return Math.Abs(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            ' Takes the absolute value of each part separately, so 3 - 4i gives 3 + 4i rather than
            ' the modulus 5.
            Return New Complex(Math.Abs(x.Real), Math.Abs(x.Imaginary))
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Return New Point3d(Math.Abs(p.X), Math.Abs(p.Y), Math.Abs(p.Z))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(Math.Abs(p.X), Math.Abs(p.Y), Math.Abs(p.Z))
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Each end is made non-negative independently, so (-3, 2) becomes (3, 2) and (-4, -1)
            ' becomes (4, 1), which reverses the interval's direction.
            x.T0 = Math.Abs(x.T0)
            x.T1 = Math.Abs(x.T1)
            Return x
        End Function
    End Class

    Public Class FuncOneOverX
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("倒数", "1/x", "计算一个值的倒数。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{797D922F-3A1D-46fe-9155-358B009B5997}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.OneOverX_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Dim result As Object
            ' A zero divisor adds an error message and returns Integer.MaxValue. Any other value
            ' produces a Double, so 4 gives 0.25 and the boxed result type differs between the
            ' branches.
            If x = 0 Then
                MyBase.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
                result = Integer.MaxValue
            Else
                result = 1.0# / x
            End If

            Return result
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Object
            ' The equality test is also true for -0.0, so both signed zeros give positive infinity
            ' after the error message.
            If x = 0 Then
                MyBase.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
                result = [Double].PositiveInfinity
            Else
                result = 1.0# / x
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            ' Uses complex division, so an input of 0 + 2i gives -0.5i.
            Return New Complex(1.0#, 0) / x
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' A point such as (2, 0, 0) becomes (0.5, +∞, +∞) and calls AddRuntimeMessage once for
            ' each zero coordinate.
            Return New Point3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            Return New Interval(CDbl(Func_Num(x.T0)), CDbl(Func_Num(x.T1)))
        End Function
    End Class
End Namespace
