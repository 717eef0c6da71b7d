' Cosecant component on AbstractGenericFunction. Its integer hook widens to double and reuses
' Func_Num, which returns 1/sin(x) but substitutes the largest finite double of matching sign when
' the sine is essentially zero. Complex input goes to Complex.Cosecant. Only the integer, number
' and complex hooks are overridden here.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncCosecant
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("余割", "Csc", "计算一个角度的余割值(正弦值的倒数)。", "数学", "三角学")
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
                Return New Guid("{D222500B-DFD5-45e0-933E-EABEFD07CBFA}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.CoSecant_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Dim result As Double
            Dim sin As Double = Math.Sin(x)
            ' Only a sine smaller than 1e-128 in magnitude takes this branch, so sin(0) gives
            ' Double.MaxValue. Because sin(π) is about 1.22e-16 in doubles, x = π returns roughly
            ' 8.17e15 instead.
            If Math.Abs(sin) < 1E-128 Then
                If sin < 0 Then
                    result = [Double].MinValue
                Else
                    result = [Double].MaxValue
                End If
            Else
                result = 1.0# / sin
            End If

            Return result
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.Cosecant()
        End Function
    End Class
End Namespace
