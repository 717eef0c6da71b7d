Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Types.Complex


Namespace ComplexComponents
''' <summary>
''' Builds a complex number with x as the real part and y as the imaginary part.
''' </summary>
Public Class Component_CreateComplex
    Inherits GH_Component


    Public Sub New()
        ' The last two arguments place the component on the 数学 tab under the 实用 panel.
        MyBase.New("创建复数", "复数", "从虚部和实部创建复数", "数学", "实用")
    End Sub


    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' The flags combine the fourth panel group with the obscure flag.
            Return GH_Exposure.quarternary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.ComposeComplex_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' This GUID identifies the component in saved files, and changing it orphans existing
            ' instances.
            Return New Guid("{63D12974-2915-4ccf-AC26-5D566C3BAC92}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        ' Both parts default to 0, so with nothing connected the output is 0 + 0i.
        pManager.AddNumberParameter("实", "R", "复数的实部数", GH_ParamAccess.item, 0)
        ' Index 1 is read into y, which becomes the imaginary part. Index 0 is read into x, which
        ' becomes the real part.
        pManager.AddNumberParameter("虚", "i", "复数的虚部数", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        ' The single output is a complex-number parameter holding one value per solve.
        pManager.AddComplexNumberParameter("复数", "C", "复数", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim x As Double, y As Double
        ' AndAlso short-circuits, so the imaginary part is read only after the real part succeeds,
        ' and either failure leaves the output empty.
        If (DA.GetData(0, x) AndAlso DA.GetData(1, y)) Then
            ' The constructor takes the real part first, then the imaginary part, so x = 3 and y =
            ' -2 give 3 - 2i.
            DA.SetData(0, New Grasshopper.Kernel.Types.Complex(x, y))
        End If
    End Sub
End Class
End Namespace
