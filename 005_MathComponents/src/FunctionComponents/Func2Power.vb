' Raises 2 to the power of the input, applying the power separately to each coordinate of a point
' or vector and to each end of an interval. Results are Doubles for every real input, integers
' included, since ^ yields Double.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class Func2Power
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("2的幂", "2º", "计算2的N次方。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{7A1E5FD7-B7DA-4244-A261-F1DA66614992}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.TwoPower_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' 2 ^ 10 gives 1024.0 and 2 ^ -1 gives 0.5, both as Double.
            Return 2 ^ x
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return 2 ^ x
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' The base is the complex number 2 + 0i, so Complex.Power can take a complex exponent.
            Dim base As New Complex(2, 0)
            Return base.Power(x)
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Dim x As Double = 2 ^ p.X
            Dim y As Double = 2 ^ p.Y
            Dim z As Double = 2 ^ p.Z
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = 2 ^ p.X
            Dim y As Double = 2 ^ p.Y
            Dim z As Double = 2 ^ p.Z
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' 2^t grows with t, so [0, 3] maps to [1, 8] with endpoint order unchanged.
            Dim domainStart As Double = 2 ^ x.T0
            Dim domainEnd As Double = 2 ^ x.T1
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
