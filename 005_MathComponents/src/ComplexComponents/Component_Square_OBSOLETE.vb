' A hidden component that squares a complex number through the AbstractComplexFunction template.
' Its nickname is Sqr, which differs from the Sqrt used by the square-root component.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Square_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("平方", "Sqr", "Compute the square of a complex number.", "复数", "多项式")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' (a+bi)^2 = (a^2-b^2) + 2abi. For example, (1+2i)^2 = -3+4i.
      Return x.Square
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
        Return New Guid("{0B0F1203-2EA8-4250-A45A-CCA7AD2E5B76}")
      End Get
    End Property
  End Class
End Namespace
