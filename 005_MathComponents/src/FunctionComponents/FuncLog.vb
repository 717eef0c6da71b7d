' Takes the natural logarithm of the input. Points, vectors and intervals are handled one
' coordinate or endpoint at a time, and complex input uses the Complex type's Log.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class FuncLog
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("自然对数", "Ln", "计算一个值的自然对数。", "数学", "多项式")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{23AFC7AA-2D2F-4ae7-B876-BF366246B826}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.NaturalLogarithm_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Results are Double: 1 gives 0, 0 gives negative infinity, and a negative integer
            ' gives NaN, as Math.Log defines.
            Return Math.Log(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return Math.Log(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Log rather than Math.Log.
            Return x.Log
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' A coordinate of zero or below gives negative infinity or NaN in that coordinate
            ' only; the others are unaffected.
            Dim x As Double = Math.Log(p.X)
            Dim y As Double = Math.Log(p.Y)
            Dim z As Double = Math.Log(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Log(p.X)
            Dim y As Double = Math.Log(p.Y)
            Dim z As Double = Math.Log(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Log increases with its argument, so a positive interval keeps its order: [1, e]
            ' becomes about [0, 1].
            Dim domainStart As Double = Math.Log(x.T0)
            Dim domainEnd As Double = Math.Log(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
