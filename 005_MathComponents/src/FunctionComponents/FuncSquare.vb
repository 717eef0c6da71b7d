' Squares the input, keeping integer results as Integer when they fit and using Double otherwise.
' Points, vectors and intervals are squared one coordinate or endpoint at a time, and complex
' input uses the Complex type's Square.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncSquare
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("平方", "Sqr", "计算一个值的平方。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{2280DDE4-9FA2-4b4a-AE2F-37D554861367}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Square_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' A square that fits an Integer stays Integer, so integer input gives an integer output: 7
            ' gives 49. A larger square comes out as a Double.
            Dim sq As Long = CLng(x) * x
            ' The Long product cannot overflow, since the largest square, that of
            ' Integer.MinValue, is 2^62. A square is never negative, so only the upper bound is
            ' tested: 50000 gives 2,500,000,000, past Integer.MaxValue, and comes back as a
            ' Double.
            If sq <= Integer.MaxValue Then Return CInt(sq)
            Return CDbl(sq)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' Double input stays Double: -1.5 gives 2.25.
            Return x * x
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Square.
            Return x.Square
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate loses its sign: (-3, 2, 0) maps to (9, 4, 0).
            Dim x As Double = p.X ^ 2
            Dim y As Double = p.Y ^ 2
            Dim z As Double = p.Z ^ 2
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = p.X ^ 2
            Dim y As Double = p.Y ^ 2
            Dim z As Double = p.Z ^ 2
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            Dim domainStart As Double = x.T0
            Dim domainEnd As Double = x.T1
            ' Endpoints are squared separately, so an interval spanning zero does not give its
            ' true range: [-3, 2] becomes the reversed interval [9, 4].
            Return New Interval(domainStart * domainStart, domainEnd * domainEnd)
        End Function

    End Class
End Namespace
