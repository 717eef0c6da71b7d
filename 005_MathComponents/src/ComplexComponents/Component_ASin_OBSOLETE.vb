' A hidden Grasshopper component with no icon that returns the complex arc-sine of its input.
' AbstractComplexFunction owns the parameters, and this class leaves the math to its
' PerformOperation override.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ASin_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("反正弦", "ASin", "Compute the arc-sine of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      Return x.ASin()
    End Function

    ''' <summary>
    ''' Hidden exposure keeps the component off the toolbar, while existing files that reference its
    ''' GUID can still open.
    ''' </summary>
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
        Return New Guid("{F18091E9-3264-4dd4-9BA6-32C77FCA0AC0}")
      End Get
    End Property

  End Class
End Namespace
