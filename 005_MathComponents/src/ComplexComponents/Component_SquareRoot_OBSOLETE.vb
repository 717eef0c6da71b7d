' A hidden component that returns the complex square root of its input through
' AbstractComplexFunction.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_SquareRoot_OBSOLETE
    Inherits AbstractComplexFunction

    Public Sub New()
      MyBase.New("平方根", "Sqrt", "Compute the square-root of a complex number.", "复数", "多项式")
    End Sub

    Protected Overrides Function PerformOperation(x As Complex) As Complex
      ' Negative real inputs have complex roots here; for example, -4 has the roots 2i and -2i.
      ' Which root comes back is decided by Complex.SquareRoot.
      Return x.SquareRoot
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
        Return New Guid("{5A22DC1A-907C-4e2f-B8DA-0E496C4E25BB}")
      End Get
    End Property
  End Class
End Namespace
