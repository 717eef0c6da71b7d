' Computes the sine of the input in radians, treating each coordinate of a point or vector and
' each end of an interval on its own. The input is flagged as an angle so it can be switched to
' degrees. The base class converts the value to radians before any Func_ method here runs.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncSin
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("正弦", "Sin", "计算一个值的正弦值。", "数学", "三角学")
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
                Return New Guid("{7663EFBB-D9B8-4c6a-A0DA-C3750A7BBE77}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Sine_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Integer input returns a Double. With degrees on, this method is skipped and the
            ' radians value goes to Func_Num instead: 90 becomes pi/2, which gives 1.
            Return Math.Sin(x)
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' Math.Sin(Math.PI) is about 1.22E-16 rather than 0, because pi is rounded in Double.
            Return Math.Sin(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Types.Complex) As Object
            ' Complex input uses the Complex type's own Sin rather than Math.Sin.
            Return x.Sin
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate is an independent angle: (0, pi/2, 0) maps to (0, 1, 0).
            Dim x As Double = Math.Sin(p.X)
            Dim y As Double = Math.Sin(p.Y)
            Dim z As Double = Math.Sin(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Math.Sin(p.X)
            Dim y As Double = Math.Sin(p.Y)
            Dim z As Double = Math.Sin(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Only the ends are mapped: [0, pi] gives about [0, 1.22E-16], even though sine
            ' reaches 1 inside it.
            Dim domainStart As Double = Math.Sin(x.T0)
            Dim domainEnd As Double = Math.Sin(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
