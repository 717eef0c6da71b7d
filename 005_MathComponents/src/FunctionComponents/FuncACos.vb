' Arc-cosine component built on AbstractGenericFunction. The integer, point, vector and interval
' hooks all route through Func_Num, which clamps inputs lying within 0.001 outside [-1, 1] before
' calling Math.Acos. Complex input goes to Complex.ACos instead, and point, vector and interval
' results are built one coordinate at a time.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncACos
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("反余弦", "ACos", "计算其余弦值为指定值的角度。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            ' Runs after the base registration so that input 0 already exists; the DirectCast
            ' expects a Param_GenericObject there and throws otherwise.
            DirectCast(pManager(0), Parameters.Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{49584390-D541-41f7-B5F6-1F9515AC0F73}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ArcCosine_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Double
            ' An input of 1.0005 is treated as 1 and gives 0, while 1.002 is passed on to
            ' Math.Acos, which returns NaN.
            If (x < -1.0#) AndAlso (Math.Abs(-1.0# - x) < 0.001) Then
                result = Math.Acos(-1.0#)
            Else
                If (x > 1.0#) AndAlso (Math.Abs(x - 1.0#) < 0.001) Then
                    result = Math.Acos(1.0#)
                Else
                    result = Math.Acos(x)
                End If
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.ACos()
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate is mapped separately and the boxed result is unboxed with CDbl, so
            ' (0, 1, -1) becomes (π/2, 0, π).
            Return New Point3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            Return New Interval(CDbl(Func_Num(x.T0)), CDbl(Func_Num(x.T1)))
        End Function
    End Class
End Namespace
