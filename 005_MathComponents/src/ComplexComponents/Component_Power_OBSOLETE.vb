' A hidden two-input component that raises the complex base A to the complex exponent B through
' AbstractComplexOperator. The class holds only that one operation and the component metadata.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Power_OBSOLETE
    Inherits AbstractComplexOperator

    Public Sub New()
      MyBase.New("幂", "Pow", "Raise a complex number to a complex power.", "复数", "多项式")
    End Sub

    Protected Overrides Function PerformOperation(A As Complex, B As Complex) As Complex
      ' Operand order matters: A is the base and B the exponent, so swapping the inputs changes
      ' the result. For example, i^2 = -1, while 2^i = cos(ln 2) + i sin(ln 2).
      Return A.Power(B)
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
        Return New Guid("{2D6CB24F-DA89-4fab-BE0F-E5D439E0217A}")
      End Get
    End Property
  End Class
End Namespace
