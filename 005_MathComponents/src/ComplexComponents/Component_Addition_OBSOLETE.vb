' A hidden component that adds two complex numbers. It uses the two-input template of
' AbstractComplexOperator, which leaves the arithmetic to PerformOperation.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_Addition_OBSOLETE
    Inherits AbstractComplexOperator

    Public Sub New()
      MyBase.New("加法", "Add", "Add two complex numbers.", "复数", "运算符")
    End Sub

    Protected Overrides Function PerformOperation(A As Complex, B As Complex) As Complex
      ' The sum is taken part by part: (1+2i) + (3-1i) gives 4+1i.
      Return A + B
    End Function

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        ' The GUID, not the class name, identifies this component in saved files.
        Return New Guid("{58669268-A825-4688-8072-7D3508FCF91C}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return Nothing
      End Get
    End Property

  End Class
End Namespace
