' A hidden component that divides one complex number by another using the two-input
' AbstractComplexOperator template. This class supplies only the quotient and the metadata.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Division_OBSOLETE
    Inherits AbstractComplexOperator

    Public Sub New()
      MyBase.New("除法", "Divide", "Divide two complex numbers.", "复数", "运算符")
    End Sub

    Protected Overrides Function PerformOperation(A As Complex, B As Complex) As Complex
      ' Order matters here: A is the dividend and B the divisor. For example, (4+2i)/(1+1i) =
      ' 3-1i. A zero divisor is left to the Complex division operator.
      Return A / B
    End Function

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{CB4EC4A1-F48E-4685-B58C-72ED27B53681}")
      End Get
    End Property
  End Class
End Namespace
