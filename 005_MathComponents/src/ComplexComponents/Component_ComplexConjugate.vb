' Produces the complex conjugate of its input. SolveInstance reads one complex item and returns
' early when it is missing or invalid. Otherwise it writes a new number with the same real part
' and the imaginary part negated, wrapped as GH_ComplexNumber for the complex output.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ComplexConjugate
    Inherits GH_Component

#Region " Boilerplate "

    Public Sub New()
      MyBase.New("复数共轭", "z*", "创建复数的共轭", "数学", "实用")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.quarternary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.ComplexConjugate_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{7D2A6064-51F0-45b2-ADC4-F417B30DCD15}")
      End Get
    End Property

#End Region

#Region " I/O "

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddComplexNumberParameter("复数", "C", "复数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      ' The output reuses the input's nickname, C, so inputs and outputs are told apart by which
      ' side they sit on, not by nickname.
      pManager.AddComplexNumberParameter("共轭", "C", "复数[C]的共轭", GH_ParamAccess.item)
    End Sub

#End Region

#Region " Computation "

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim c As Complex = Complex.NaN
      If Not DA.GetData(0, c) Then Return
      If Not c.IsValid Then Return

      ' For example, 3+4i becomes 3-4i, and a purely real value such as 2 keeps the same value.
      DA.SetData(0, New GH_ComplexNumber(New Complex(c.Real, -c.Imaginary)))

    End Sub

#End Region

  End Class
End Namespace
