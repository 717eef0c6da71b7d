Imports Grasshopper.Kernel

Namespace ColourComponents
''' <summary>
''' Splits a colour into alpha plus HSL channels computed by RhinoCommon's ColorHSL.
''' </summary>
Public Class Component_ColourSplitAHSL
    Inherits GH_Component

    ''' <summary>
    ''' The constructor passes the display name, nickname and description, followed by the tab and
    ''' panel the component is placed under.
    ''' </summary>
    Public Sub New()
        MyBase.New("分割AHSL", "AHSL", _
                   "将色彩分割成浮点{AHSL}通道。", _
                   "显示", "色彩")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        ' Item access makes Grasshopper call SolveInstance once per incoming colour, so a list of
        ' colours gives matching lists on every output.
        pManager.AddColourParameter("色彩", "C", "输入的色彩", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        ' Output indices 0 to 3 are the ones SolveInstance writes A, H, S and L to, so any
        ' reordering here must be matched in the SetData calls.
        pManager.AddNumberParameter("α", "A", "α通道", GH_ParamAccess.item)
        pManager.AddNumberParameter("色相", "H", "色相", GH_ParamAccess.item)
        pManager.AddNumberParameter("饱和度", "S", "饱和度", GH_ParamAccess.item)
        pManager.AddNumberParameter("明度", "L", "明度", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim cVal As Grasshopper.Kernel.Types.GH_Colour = Nothing
        ' When no colour can be read, all four outputs stay empty for this iteration.
        If (DA.GetData(0, cVal)) Then
            ' ColorHSL is built from the whole System.Drawing.Color, but alpha is read from the
            ' original colour below instead.
            Dim hsl As New Rhino.Display.ColorHSL(cVal.Value)

            ' Alpha is scaled to 0..1 to match the float HSL channels, for example 128 gives
            ' 0.502.
            DA.SetData(0, cVal.Value.A / 255.0#)
            ' Hue, saturation and lightness are passed on exactly as ColorHSL reports them, with
            ' no rescaling.
            DA.SetData(1, hsl.H)
            DA.SetData(2, hsl.S)
            DA.SetData(3, hsl.L)
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Saved definitions find this component by its GUID, so changing it stops them from
            ' loading it.
            Return New Guid("{0A1331C8-C58D-4B3F-A886-47051532E35E}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.SplitAHSL_24x24
        End Get
    End Property
End Class
End Namespace
