' Computes the cosine of the input in radians, treating each coordinate of a point or vector and
' each end of an interval on its own. The input is flagged as an angle so it can be switched to
' degrees. The base class then converts the value before any Func_ method here runs.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Namespace FunctionComponents

    Public Class FuncCos
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("余弦", "Cos", "计算一个值的余弦值。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            ' Flags input 0 as an angle; its UseDegrees value is what the base class reads before
            ' each solution.
            CType(pManager(0), Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{D2D2A900-780C-4d58-9A35-1F9D8D35DF6F}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Cosine_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Integer input returns a Double: cos(0) is 1.0 and cos(3) is about -0.99. With
            ' degrees on, this method is skipped in favour of Func_Num.
            Return Math.Cos(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object

            Return Math.Cos(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Cos rather than Math.Cos.
            Return x.Cos
        End Function


        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate is an independent angle: (0, pi, 0) maps to about (1, -1, 1).
            Dim x As Double = Math.Cos(p.X)
            Dim y As Double = Math.Cos(p.Y)
            Dim z As Double = Math.Cos(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Cos(p.X)
            Dim y As Double = Math.Cos(p.Y)
            Dim z As Double = Math.Cos(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Only the two ends are mapped, so the result is not the range of cosine over the
            ' interval. [0, pi] gives the reversed interval [1, -1], and [0, 2pi] gives [1, 1] up
            ' to rounding.
            Dim domainStart As Double = Math.Cos(x.T0)
            Dim domainEnd As Double = Math.Cos(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
