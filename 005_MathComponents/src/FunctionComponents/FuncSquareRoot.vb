' Takes square roots, switching to a Complex result for negative integers and numbers. Points,
' vectors and intervals pass each coordinate or endpoint straight to Math.Sqrt. Complex input uses
' the Complex type's SquareRoot.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncSquareRoot
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("平方根", "Sqrt", "计算一个值的平方根。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{AD476CB7-B6D1-41c8-986B-0DF243A64146}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.SquareRoot_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Zero returns an Integer 0 rather than a Double, so the output type follows the
            ' branch taken.
            If x = 0 Then Return 0
            ' A negative value becomes the complex number x + 0i, and its complex square root is
            ' returned, so -4 yields a Complex output instead of NaN.
            If x < 0 Then
                Dim C As New Complex(CDbl(x), 0)
                Return C.SquareRoot
            End If

            ' Positive integers return a Double: 9 gives 3.0 and 2 gives about 1.414.
            Return Math.Sqrt(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' Zero returns the Double 0.0 here, unlike the Integer 0 from Func_Int.
            If x = 0 Then Return 0.0R
            If x < 0 Then
                Dim C As New Complex(x, 0)
                Return C.SquareRoot
            End If

            Return Math.Sqrt(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own SquareRoot.
            Return x.SquareRoot
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' There is no complex fallback per coordinate: a negative coordinate becomes NaN in
            ' that coordinate only, so (4, -1, 0) maps to (2, NaN, 0).
            Dim x As Double = Math.Sqrt(p.X)
            Dim y As Double = Math.Sqrt(p.Y)
            Dim z As Double = Math.Sqrt(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Sqrt(p.X)
            Dim y As Double = Math.Sqrt(p.Y)
            Dim z As Double = Math.Sqrt(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' The square root increases with its argument, so [4, 9] becomes [2, 3]. A negative
            ' endpoint gives NaN.
            Dim domainStart As Double = Math.Sqrt(x.T0)
            Dim domainEnd As Double = Math.Sqrt(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
