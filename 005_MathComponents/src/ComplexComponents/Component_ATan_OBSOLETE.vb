' A hidden Grasshopper component that computes the complex arc-tangent. The class only fills in
' the AbstractComplexFunction template with a name, the ATan call, the exposure, the icon and the
' identity.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ATan_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("反正切", "ATan", "Compute the arc-tangent of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' Whatever Complex.ATan returns at its branch points, ±i, is passed on unchanged.
      Return x.ATan()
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
        Return New Guid("{4E8AAD42-9111-470c-9ACD-7AE365D8BBA4}")
      End Get
    End Property

  End Class
End Namespace
