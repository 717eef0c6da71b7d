' Raises 10 to the power of the input for each kind the base class dispatches, working separately
' on each coordinate of a point or vector and each end of an interval. Every real result is a
' Double, integer input included, because VB's ^ operator returns Double.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class Func10Power
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("10的幂", "10º", "计算10的N次方。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{2EBB82EF-1F90-4ac9-9A71-1FE0F4EF7044}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.PowerOfTen_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' 10 ^ 3 gives 1000.0 and 10 ^ -2 gives 0.01. Exponents beyond about 308 overflow the
            ' Double to positive infinity.
            Return 10 ^ x
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return 10.0R ^ x
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' The base is written as the complex number 10 + 0i so that Complex.Power can take a
            ' complex exponent.
            Dim base As New Complex(10, 0)
            Return base.Power(x)
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Dim x As Double = 10 ^ p.X
            Dim y As Double = 10 ^ p.Y
            Dim Z As Double = 10 ^ p.Z
            Return New Point3d(x, y, Z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = 10 ^ p.X
            Dim y As Double = 10 ^ p.Y
            Dim z As Double = 10 ^ p.Z
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Because 10^t increases with t, endpoint order is kept: [1, 2] becomes [10, 100], and
            ' a reversed interval stays reversed.
            Dim domainStart As Double = 10.0R ^ x.T0
            Dim domainEnd As Double = 10.0R ^ x.T1
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
