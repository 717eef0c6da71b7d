' A hidden complex tangent component that plugs the Tan operation into the single-input template
' of AbstractComplexFunction.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Tan_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("正切", "Tan", "Compute the tangent of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' Tangent is sin/cos, so tan(0) = 0 and the odd multiples of pi/2 are poles. How those poles
      ' are handled comes from Complex.Tan.
      Return x.Tan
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
        Return New Guid("{0BC93049-E1A7-44b5-8068-C7DDC85A9F46}")
      End Get
    End Property

  End Class
End Namespace
