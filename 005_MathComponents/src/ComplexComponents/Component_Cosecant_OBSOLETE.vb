' A hidden component that returns the complex co-secant of its input through the
' AbstractComplexFunction template. Unlike most related components, its display name is in
' English.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Cosecant_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("Cosecant", "Cosec", "Compute the co-secant of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' Co-secant is 1/sin, so inputs at multiples of pi hit a pole. Whatever Complex.Cosecant
      ' yields there is passed through.
      Return x.Cosecant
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
        Return New Guid("{99197A17-D5C7-419b-ACDE-ECA2737F3C58}")
      End Get
    End Property
  End Class
End Namespace
