' A hidden component with no icon that maps a complex angle to its co-tangent by overriding
' AbstractComplexFunction.PerformOperation.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_CoTangent_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("余切", "Cotan", "Compute the co-tangent of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' CoTan is read here as a property, without parentheses, unlike the ACos, ASin and ATan
      ' calls in the related components. The result is passed back as it is.
      Return x.CoTan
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
        Return New Guid("{39461433-AC44-4298-94A9-988F983E347C}")
      End Get
    End Property
  End Class
End Namespace
