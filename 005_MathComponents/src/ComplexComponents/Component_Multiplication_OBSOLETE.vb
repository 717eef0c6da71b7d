' A hidden two-input component that multiplies complex numbers using the AbstractComplexOperator
' template. This class adds only the product and the component metadata.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Multiplication_OBSOLETE
    Inherits AbstractComplexOperator

    Public Sub New()
      MyBase.New("乘法", "Multiply", "Multiply two complex numbers.", "复数", "运算符")
    End Sub

    Protected Overrides Function PerformOperation(A As Complex, B As Complex) As Complex
      ' (a+bi)(c+di) = (ac-bd) + (ad+bc)i. For example, (1+2i)(3+4i) = -5+10i. Unlike division,
      ' swapping the operands does not change the result.
      Return A * B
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
        Return New Guid("{2F643AB6-B9A4-4923-B3DA-F9D52B0CBA14}")
      End Get
    End Property
  End Class
End Namespace
