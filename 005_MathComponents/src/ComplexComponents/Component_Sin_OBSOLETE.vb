' A hidden component that computes the complex sine of its input through the
' AbstractComplexFunction template. It has no icon of its own.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Sin_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("正弦", "Sin", "Compute the sine of a complex angle.", "复数", "三角学")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' The complex sine is unbounded away from the real axis; for example, sin(i) = i*sinh(1),
      ' about 1.175i.
      Return x.Sin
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
        ' This GUID stays fixed so that saved definitions resolve to this class.
        Return New Guid("{C53932EB-7C8C-4825-AE98-E36BBA97232D}")
      End Get
    End Property
  End Class
End Namespace
