' A hidden component that raises e to a complex power through AbstractComplexFunction. Its English
' display name differs from the Chinese names used by most related components.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Exponential_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("Exponential", "Exp", "Compute the exponential of a complex number.", "复数", "多项式")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' exp(a+bi) = e^a(cos b + i sin b), so exp(i*pi) comes out as -1 up to rounding.
      Return x.Exponential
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
        Return New Guid("{582F96C6-ED0C-4710-9B5E-A05ADDBA9F42}")
      End Get
    End Property
  End Class
End Namespace
