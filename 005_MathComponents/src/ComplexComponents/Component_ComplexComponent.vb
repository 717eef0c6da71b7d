' Splits a complex number into its real and imaginary parts as two number outputs. SolveInstance
' reads one item-access complex input. It fills output 0 with the real part and output 1 with the
' imaginary part, or neither of them when the input is missing or invalid.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ComplexComponent
    Inherits GH_Component

#Region " Boilerplate "

    Public Sub New()
      MyBase.New("复数部分", "复数", "从复数提取虚部和实部", "数学", "实用")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.quarternary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.DecomposeComplex_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{1F384257-B26B-4160-A6D3-1DCD89B64ACD}")
      End Get
    End Property

#End Region

#Region " I/O "

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddComplexNumberParameter("复数", "C", "要取出内部的复数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("实", "R", "复数的实部数", GH_ParamAccess.item)
      pManager.AddNumberParameter("虚", "i", "复数的虚部数", GH_ParamAccess.item)
    End Sub

#End Region

#Region " Computation "

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim c As Complex = Complex.NaN
      If Not DA.GetData(0, c) Then Return
      ' An invalid value returns early, so both outputs stay empty together and one is never set
      ' alone.
      If Not c.IsValid Then Return

      ' For 3+4i, R receives 3 and i receives 4. The output indices follow the order of
      ' registration in RegisterOutputParams.
      DA.SetData(0, c.Real)
      DA.SetData(1, c.Imaginary)

    End Sub

#End Region

  End Class
End Namespace
