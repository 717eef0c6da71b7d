' A hidden component that returns the complex natural logarithm of its input by overriding
' PerformOperation of AbstractComplexFunction.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_NaturalLogarithm_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("对数", "Ln", "Compute the natural logarithm of a complex number.", "复数", "多项式")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' The complex logarithm has many values. Complex.Log decides which branch is returned and
      ' how zero is handled, and this override passes its result on unchanged.
      Return x.Log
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
        Return New Guid("{BC4A27FC-CBB9-4802-BD4A-17AB33AD1826}")
      End Get
    End Property
  End Class
End Namespace
