' Reads one complex number and outputs its argument, the angle, as a plain number. The component
' has one item-access complex input and one number output. SolveInstance handles one item at a
' time and quietly skips any input that is missing or invalid, which leaves that output slot
' empty.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ComplexComponents
  Public Class Component_ComplexArgument
    Inherits GH_Component

#Region " Boilerplate "

    Public Sub New()
      MyBase.New("复数辐角", "Arg", "获取一个复数的辐角", "数学", "实用")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' The quarternary flag places the component in the fourth toolbar section, and the obscure
        ' flag is combined with it.
        Return GH_Exposure.quarternary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.ComplexArgument_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{BE715E4C-D6D8-447b-A9C3-6FEA700D0B83}")
      End Get
    End Property

#End Region

#Region " I/O "

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddComplexNumberParameter("复数", "C", "复数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("辐角", "A", "复数[C]的辐角", GH_ParamAccess.item)
    End Sub

#End Region

#Region " Computation "

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      ' The value starts as NaN so that a failed read leaves nothing meaningful behind. Either
      ' guard below returns before SetData, so no argument is produced for that item.
      Dim c As Complex = Complex.NaN
      If Not DA.GetData(0, c) Then Return
      If Not c.IsValid Then Return

      DA.SetData(0, c.Argument)

    End Sub

#End Region

  End Class
End Namespace
