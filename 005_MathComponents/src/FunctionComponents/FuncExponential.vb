' Computes e raised to the input, coordinate by coordinate for points and vectors and endpoint by
' endpoint for intervals. Complex input uses the Complex type's Exponential.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncExponential
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("E的幂", "Eº", "计算E的N次方。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{C717F26F-E4A0-475c-8E1C-B8F77AF1BC99}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.ePower_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Integer input returns a Double: 0 gives 1.0 and 1 gives about 2.71828.
            Return Math.Exp(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' Arguments above about 709.78 overflow to positive infinity, and very negative ones
            ' underflow to 0.
            Return Math.Exp(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Exponential rather than Math.Exp.
            Return x.Exponential
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Coordinates are independent: (0, 1, -1) maps to about (1, 2.718, 0.368).
            Dim x As Double = Math.Exp(p.X)
            Dim y As Double = Math.Exp(p.Y)
            Dim z As Double = Math.Exp(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Exp(p.X)
            Dim y As Double = Math.Exp(p.Y)
            Dim z As Double = Math.Exp(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' e^t increases with t, so endpoint order is kept: [0, 1] becomes about [1, 2.718].
            Dim domainStart As Double = Math.Exp(x.T0)
            Dim domainEnd As Double = Math.Exp(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
