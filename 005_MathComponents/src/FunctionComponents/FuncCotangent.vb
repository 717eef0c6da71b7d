' Cotangent component on AbstractGenericFunction. The integer hook widens to double and reuses
' Func_Num, which returns 1/tan(x) and substitutes the largest finite double of matching sign when
' the tangent is essentially zero. Complex input goes to Complex.CoTan, and only the integer,
' number and complex hooks are overridden.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncCoTangent
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("余切", "Cot", "计算一个角度的余切值(正切值的倒数)。", "数学", "三角学")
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
                Return New Guid("{1F602C33-F38E-4f47-898B-359F0A4DE3C2}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.CoTangent_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Double
            Dim tan As Double = Math.Tan(x)
            ' tan(0) is 0 and yields Double.MaxValue, even for -0.0, because -0.0 < 0 is false.
            ' Since tan(π) is about -1.22e-16, x = π gives roughly -8.17e15 rather than
            ' Double.MinValue.
            If Math.Abs(tan) < 1E-128 Then
                If tan < 0 Then
                    result = [Double].MinValue
                Else
                    result = [Double].MaxValue
                End If
            Else
                result = 1.0# / tan
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.CoTan()
        End Function
    End Class
End Namespace
