' Cubes the input, keeping integers as Integer when the cube fits and otherwise working in Double.
' Points, vectors and intervals are handled one coordinate or endpoint at a time, and complex
' input goes through Complex.Power.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncCube
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("立方", "立方", "计算一个值的立方。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{7E3185EB-A38C-4949-BCF2-0E80DEE3A344}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Cube_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' The output type matches the input when the cube fits in an Integer: 3 gives 27.
            Dim cube As Double = CDbl(x) * x * x
            ' Forming the product in Double means it cannot overflow Integer. Every cube inside
            ' the Integer range is below 2^53 and so exact, which keeps this range test exact.
            ' 2000 cubed is 8.0E9, past Integer.MaxValue, so it comes back as a Double.
            If cube >= Integer.MinValue AndAlso cube <= Integer.MaxValue Then Return CInt(cube)
            Return cube
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' Double input stays Double, and the sign is kept: -1.5 gives -3.375.
            Return x * x * x
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            ' The complex value is raised to the exponent 3 + 0i.
            Return x.Power(New Complex(3, 0))
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Negative coordinates keep their sign, since the exponent is a whole number: a
            ' coordinate of -2 gives -8.
            Dim x As Double = p.X ^ 3
            Dim y As Double = p.Y ^ 3
            Dim z As Double = p.Z ^ 3
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = p.X ^ 3
            Dim y As Double = p.Y ^ 3
            Dim z As Double = p.Z ^ 3
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            Dim domainStart As Double = x.T0
            Dim domainEnd As Double = x.T1
            ' Cubing is increasing, so endpoint order is kept: [-2, 3] becomes [-8, 27].
            Return New Interval(domainStart * domainStart * domainStart, domainEnd * domainEnd * domainEnd)
        End Function

    End Class
End Namespace
