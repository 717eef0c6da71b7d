' Computes sinc, sin(x)/x, taking the value 1 at zero, for numbers and for each coordinate of
' points and vectors and each end of an interval. There is no complex override, so complex input
' falls back to the base class error and a Nothing result. The input is flagged as an angle, so
' degrees are converted to radians first.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncSinc
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("Sinc", "Sinc", "计算一个值的sinc值(Sinus Cardinalis(拉丁文;重要的正弦))。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            ' Flags input 0 as an angle; its UseDegrees value is what the base class reads before
            ' each solution.
            CType(pManager(0), Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{A2D9503D-A83C-4d71-81E0-02AF8D09CD0C}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return Global.MathComponents.My.Resources.Resources.Sinc_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Zero returns 1.0, the limit of sin(x)/x, instead of dividing by zero. An input of 1
            ' gives about 0.8415.
            If Math.Abs(x) = 0 Then Return 1.0R
            Return Math.Sin(x) / x
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' For magnitudes below 1E-32, sin(x) equals x in Double, so the quotient would be 1
            ' anyway; returning 1.0 also covers zero. Pi gives about 3.9E-17.
            If Math.Abs(x) < 1.0E-32 Then Return 1.0R
            Return Math.Sin(x) / x
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate reuses Func_Num, so a zero coordinate maps to 1 rather than failing.
            Dim x As Double = Func_Num(p.X)
            Dim y As Double = Func_Num(p.Y)
            Dim z As Double = Func_Num(p.Z)
            Return New Point3d(x, y, z)
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Dim x As Double = Func_Num(p.X)
            Dim y As Double = Func_Num(p.Y)
            Dim z As Double = Func_Num(p.Z)
            Return New Vector3d(x, y, z)
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Endpoints are mapped separately: [0, pi] gives about [1, 3.9E-17].
            Dim domainStart As Double = Func_Num(x.T0)
            Dim domainEnd As Double = Func_Num(x.T1)
            Return New Interval(domainStart, domainEnd)
        End Function

    End Class
End Namespace
