' Builds a colour from four floating-point channels: alpha, lightness, chroma and hue.
' SolveInstance reads all four inputs and rejects any value that is missing or not a valid double.
' It then converts a Rhino ColorLCH into a System.Drawing.Color for the single output. With no
' inputs connected, the defaults give an opaque colour with zero lightness, full chroma and hue
' 0.5.
Imports Grasshopper.Kernel

Namespace ColourComponents
Public Class Component_ColourLCH
    Inherits GH_Component

    Public Sub New()
        MyBase.New("色彩LCH", "LCH", _
                   "从浮点{CIE LCH}通道创建色彩。", _
                   "显示", "色彩")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("α", "A", "α通道(α被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
        pManager.AddNumberParameter("明度", "L", "明度通道(明度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
        pManager.AddNumberParameter("色度", "C", "色度通道(色度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
        pManager.AddNumberParameter("色相", "H", "色相通道(色相被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim alpha As Double = Double.NaN
        Dim L As Double = Double.NaN
        Dim C As Double = Double.NaN
        Dim H As Double = Double.NaN

        ' AndAlso short-circuits, so the first missing input stops any further reads. If any
        ' channel is missing, NaN or otherwise invalid, the output is left unset for this
        ' iteration.
        If DA.GetData(0, alpha) AndAlso _
           DA.GetData(1, L) AndAlso _
           DA.GetData(2, C) AndAlso _
           DA.GetData(3, H) AndAlso _
           Rhino.RhinoMath.IsValidDouble(alpha) AndAlso _
           Rhino.RhinoMath.IsValidDouble(L) AndAlso _
           Rhino.RhinoMath.IsValidDouble(C) AndAlso _
           Rhino.RhinoMath.IsValidDouble(H) Then

            ' The assignment relies on ColorLCH converting to System.Drawing.Color. The channel
            ' values are passed as they arrive, with no clamping to the 0 to 1 range described in
            ' the inputs.
            Dim rv As System.Drawing.Color = New Rhino.Display.ColorLCH(alpha, L, C, H)
            DA.SetData(0, rv)
        End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{75A07554-8A2C-4d87-81B9-D854F498509D}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.CieLCH_24x24
        End Get
    End Property
End Class
End Namespace
