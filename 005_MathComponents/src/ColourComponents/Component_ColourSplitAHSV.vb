Imports Grasshopper.Kernel

Namespace ColourComponents
''' <summary>
''' Splits a colour into alpha plus HSV channels computed by RhinoCommon's ColorHSV.
''' </summary>
Public Class Component_ColourSplitAHSV
    Inherits GH_Component

    Public Sub New()
        ' The category and subcategory strings match the AHSL splitter, so both appear in the same
        ' panel.
        MyBase.New("分割AHSV", "AHSV", _
                   "将色彩分割成浮点{AHSV}通道。", _
                   "显示", "色彩")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        ' The colour is taken per item, so each colour in a list yields one value on each of the
        ' four outputs.
        pManager.AddColourParameter("色彩", "C", "输入的色彩", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("α", "A", "α通道", GH_ParamAccess.item)
        pManager.AddNumberParameter("色相", "H", "色相", GH_ParamAccess.item)
        pManager.AddNumberParameter("饱和度", "S", "饱和度", GH_ParamAccess.item)
        ' The fourth output carries V (value) where the AHSL splitter carries lightness, and
        ' SolveInstance fills it with index 3.
        pManager.AddNumberParameter("值", "V", "值(亮度)", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim cVal As Grasshopper.Kernel.Types.GH_Colour = Nothing
        ' A failed read leaves every output unset for this iteration instead of writing zeros.
        If (DA.GetData(0, cVal)) Then
            ' ColorHSV converts the colour's channels, and the alpha output comes straight from
            ' the source colour.
            Dim hsv As New Rhino.Display.ColorHSV(cVal.Value)

            ' Alpha is scaled to 0..1 to match the float HSV channels, for example 64 gives 0.251.
            DA.SetData(0, cVal.Value.A / 255.0#)
            ' H, S and V are copied from ColorHSV unchanged, so their ranges are whatever
            ' RhinoCommon gives.
            DA.SetData(1, hsv.H)
            DA.SetData(2, hsv.S)
            DA.SetData(3, hsv.V)
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' Secondary exposure puts this beside the AHSL splitter in the second group of the
            ' panel.
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' This GUID is how saved files refer to the component, so it must stay fixed.
            Return New Guid("{D84D2C2A-2813-4667-AFB4-46642581E5F9}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.SplitAHSV_24x24
        End Get
    End Property
End Class
End Namespace
