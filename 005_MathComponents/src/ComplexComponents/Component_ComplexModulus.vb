' Outputs the modulus, or magnitude, of a complex number as a plain number through one item-access
' input and one number output. SolveInstance reads the value and skips missing or invalid input
' without setting any output. Otherwise it passes Complex.Modulus straight through.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ComplexModulus
    Inherits GH_Component

#Region " Boilerplate "

    Public Sub New()
      MyBase.New("复数模量", "CMod", "获取一个复数的模量", "数学", "实用")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.quarternary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.ComplexModulus_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{88FB33F9-F467-452b-A0E3-44BDB78A9B06}")
      End Get
    End Property

#End Region

#Region " I/O "

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddComplexNumberParameter("复数", "C", "复数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("取模", "M", "复数[C]的模量", GH_ParamAccess.item)
    End Sub

#End Region

#Region " Computation "

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      ' Starting from NaN and then testing IsValid means an unusable value returns early instead
      ' of giving a false magnitude.
      Dim c As Complex = Complex.NaN
      If Not DA.GetData(0, c) Then Return
      If Not c.IsValid Then Return

      ' For example, 3+4i has modulus sqrt(9+16) = 5.
      DA.SetData(0, c.Modulus)

    End Sub

#End Region

  End Class
End Namespace
