' Takes the base-10 logarithm of the input. Math.Log10 is applied to each coordinate of a point or
' vector and to each end of an interval, and complex input uses the Complex type's Log10.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncLog10
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("对数", "Log", "以10为底，计算一个值的对数。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{27D6F724-A701-4585-992F-3897488ABF08}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Logarithm_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Integer input returns a Double: 1000 gives 3.0, 0 gives negative infinity, and
            ' negatives give NaN.
            Return Math.Log10(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return Math.Log10(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Log10 rather than Math.Log10.
            Return x.Log10
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Coordinates are independent, so (100, 1, 0.1) maps to about (2, 0, -1).
            Dim x As Double = Math.Log10(p.X)
            Dim y As Double = Math.Log10(p.Y)
            Dim z As Double = Math.Log10(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Log10(p.X)
            Dim y As Double = Math.Log10(p.Y)
            Dim z As Double = Math.Log10(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Log10 increases with its argument, so [10, 1000] becomes [1, 3] with order kept. An
            ' endpoint at zero or below gives infinity or NaN.
            Dim domainStart As Double = Math.Log10(x.T0)
            Dim domainEnd As Double = Math.Log10(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
