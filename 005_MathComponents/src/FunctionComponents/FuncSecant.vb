' Secant component on AbstractGenericFunction. The integer hook widens to double and reuses
' Func_Num, which returns 1/cos(x) and substitutes the largest finite double of matching sign when
' the cosine is essentially zero. Complex input goes to Complex.Secant, and only the integer,
' number and complex hooks are overridden.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncSecant
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("正割", "Sec", "计算一个角度的正割值(余弦值的倒数)。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            DirectCast(pManager(0), Parameters.Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{60103DEF-1BB7-4700-B294-3A89100525C4}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Secant_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Double
            Dim cos As Double = Math.Cos(x)
            ' cos(0) is 1 and gives 1. cos(π/2) in doubles is about 6.12e-17, far above 1e-128, so
            ' x = π/2 returns about 1.63e16 rather than Double.MaxValue.
            If Math.Abs(cos) < 1E-128 Then
                If cos < 0 Then
                    result = [Double].MinValue
                Else
                    result = [Double].MaxValue
                End If
            Else
                result = 1.0# / cos
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.Secant()
        End Function
    End Class
End Namespace
