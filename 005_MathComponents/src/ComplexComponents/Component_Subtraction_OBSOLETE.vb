' A hidden two-input component that subtracts complex numbers using the AbstractComplexOperator
' template.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Subtraction_OBSOLETE
    Inherits AbstractComplexOperator

    Public Sub New()
      MyBase.New("减法", "Minus", "Subtract two complex numbers.", "复数", "运算符")
    End Sub

    Protected Overrides Function PerformOperation(A As Complex, B As Complex) As Complex
      ' B is subtracted from A, so the order of the inputs matters: (5+3i) - (2+1i) = 3+2i, while
      ' the reverse gives -3-2i.
      Return A - B
    End Function

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        ' Saved files locate this component by its GUID, so changing the GUID would leave existing
        ' instances without a matching class.
        Return New Guid("{BABECCA6-9813-4146-B150-CD72F743E47C}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return Nothing
      End Get
    End Property

  End Class
End Namespace
