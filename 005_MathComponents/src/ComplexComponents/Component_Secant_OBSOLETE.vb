' A hidden complex secant component built from the AbstractComplexFunction template. Only the
' operation and the metadata are defined here.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Secant_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("正割", "Sec", "Compute the secant of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' Secant is 1/cos, so sec(0) = 1 and inputs at odd multiples of pi/2 are poles. How those
      ' poles are handled is up to Complex.Secant.
      Return x.Secant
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
        Return New Guid("{D879E74C-6FE3-4cbf-B3FA-60A7C48B73E7}")
      End Get
    End Property
  End Class
End Namespace
