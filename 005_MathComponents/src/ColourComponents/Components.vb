' Defines Grasshopper components that build one colour from four numeric channels in several
' colour models: integer ARGB, fractional ARGB, HSL, HSV, CIE XYZ, CMYK and CIE L*ab. The two ARGB
' components pass their channels to ColourUtil.ColourFromARGB, which scales where needed and
' clamps each channel to 0 to 255. The other components construct the matching Rhino.Display
' colour structure and cast it to System.Drawing.Color. Each SolveInstance reads its four inputs
' in index order and stops at the first missing one. The floating-point components also skip any
' input that is not a valid number, so no output is written in those cases.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Display
Imports GH = Grasshopper
Imports MathComponents.My.Resources


Namespace ColourComponents

#Region "ARGB - Colour constructors"

  ''' <summary>
  ''' Builds a colour from integer alpha, red, green and blue channels.
  ''' </summary>
  Public Class Component_ColourRGB
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩RGB", "RGB", "从{RGB}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      ' The default alpha of 255 gives an opaque colour, and the colour channels default to 0, so
      ' an unconnected component yields opaque black.
      pManager.AddIntegerParameter("α", "A", "α通道(255=不透明)", GH_ParamAccess.item, 255)
      pManager.AddIntegerParameter("红", "R", "红色通道", GH_ParamAccess.item, 0)
      pManager.AddIntegerParameter("绿", "G", "绿色通道", GH_ParamAccess.item, 0)
      pManager.AddIntegerParameter("蓝", "B", "蓝色通道", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Integer = Nothing
      Dim r As GH_Integer = Nothing
      Dim g As GH_Integer = Nothing
      Dim b As GH_Integer = Nothing

      ' All four reads must succeed; otherwise the output is left empty for this iteration.
      If DA.GetData(0, a) AndAlso DA.GetData(1, r) AndAlso DA.GetData(2, g) AndAlso DA.GetData(3, b) Then
        ' ColourFromARGB clamps each channel before building the colour, so out-of-range inputs do
        ' not reach Color.FromArgb. For example, R=300 becomes 255 and G=-5 becomes 0.
        Dim col As GH_Colour = ColourUtil.ColourFromARGB(a.Value, r.Value, g.Value, b.Value)
        DA.SetData(0, col)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Listed in the primary ribbon section, unlike the Boolean gates, which use the obscure
        ' flag.
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        ' The component is identified by this fixed GUID, so it must stay unchanged for saved
        ' definitions to resolve this component.
        Return New Guid("{49D2E200-B34E-4e1c-82A3-07FEB4CB9378}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return ARGB_24x24
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Builds a colour from fractional channels, where 1.0 corresponds to the full byte value 255.
  ''' </summary>
  Public Class Component_ColourRGB_Fractional
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩RGB(f)", "fRGB", "从浮点{RGB}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      ' The default alpha of 1.0 is opaque, matching the 255 default of the integer variant.
      pManager.AddNumberParameter("α", "A", "α通道(1.0=不透明)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("红", "R", "红色通道", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("绿", "G", "绿色通道", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("蓝", "B", "蓝色通道", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Number = Nothing
      Dim r As GH_Number = Nothing
      Dim g As GH_Number = Nothing
      Dim b As GH_Number = Nothing

      If DA.GetData(0, a) AndAlso DA.GetData(1, r) AndAlso DA.GetData(2, g) AndAlso DA.GetData(3, b) Then
        ' The colour is built only when all four numbers pass the GH_Number validity check;
        ' otherwise nothing is output.
        If a.IsValid AndAlso r.IsValid AndAlso g.IsValid AndAlso b.IsValid Then
          ' The double overload multiplies each channel by 255, rounds with Convert.ToInt32 (which
          ' rounds halves to even) and then clamps. For example, R=0.5 gives 127.5, which rounds
          ' to 128, and R=1.2 gives 306, which clamps to 255.
          Dim col As GH_Colour = ColourUtil.ColourFromARGB(a.Value, r.Value, g.Value, b.Value)
          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{F35132C0-C298-4b9c-B446-42E960F52677}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return ARGB_Fractional_24x24
      End Get
    End Property
  End Class

#End Region

#Region "HSL - Colour constructors"

  ''' <summary>
  ''' Builds a colour from alpha, hue, saturation and lightness in the range 0 to 1, wrapping hue
  ''' into that range.
  ''' </summary>
  Public Class Component_ColourHSL
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩HSL", "HSL", "从浮点{HSL}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddNumberParameter("α", "A", "α通道(α被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("色相", "H", "色相通道(色相被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("饱和度", "S", "饱和度通道(饱和度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      ' With the defaults of hue 0, saturation 1 and lightness 0.5, an unconnected component gives
      ' a fully saturated hue-zero colour.
      pManager.AddNumberParameter("明度", "L", "明度通道(明度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Each channel starts as NaN. If a read were to leave a value unchanged, the later
      ' IsValidDouble check would reject it.
      Dim a As Double = Double.NaN
      Dim h As Double = Double.NaN
      Dim s As Double = Double.NaN
      Dim l As Double = Double.NaN

      If DA.GetData(0, a) AndAlso DA.GetData(1, h) AndAlso DA.GetData(2, s) AndAlso DA.GetData(3, l) Then
        ' Every channel must be a valid double, so NaN or infinite inputs produce no output.
        If Rhino.RhinoMath.IsValidDouble(a) AndAlso Rhino.RhinoMath.IsValidDouble(h) AndAlso Rhino.RhinoMath.IsValidDouble(s) AndAlso Rhino.RhinoMath.IsValidDouble(l) Then
          ' Hue is treated as cyclic. Values above 1 keep only their fractional part, so 1.25
          ' becomes 0.25. The value 1.0 itself is left as it is.
          If h < 0.0 OrElse h > 1.0 Then h = h Mod 1.0
          ' The VB Mod result keeps the sign of the dividend, so a negative hue is still negative
          ' after the previous line. Adding 1 brings it into range: -0.25 Mod 1.0 gives -0.25,
          ' which becomes 0.75.
          If h < 0.0 Then h = h + 1.0
          ' ColorHSL is constructed with alpha first, then hue, saturation and lightness, and
          ' converted to System.Drawing.Color through its cast operator.
          Dim col As Color = CType(New ColorHSL(a, h, s, l), Color)

          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{A45D68B3-C299-4b17-BDAE-7975F216CEC6}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return AHSL_24x24
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Builds a colour from alpha, hue, saturation and value in the range 0 to 1, wrapping hue the
  ''' same way as the HSL component.
  ''' </summary>
  Public Class Component_ColourHSV
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩HSV", "HSV", "从浮点{HSV}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddNumberParameter("α", "A", "α通道(α被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("色相", "H", "色相通道(色相被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("饱和度", "S", "饱和度通道(饱和度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("值", "V", "值通道(值/亮度定义在{0.0到1.0}范围内)", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As Double = Double.NaN
      Dim h As Double = Double.NaN
      Dim s As Double = Double.NaN
      Dim v As Double = Double.NaN

      If DA.GetData(0, a) AndAlso DA.GetData(1, h) AndAlso DA.GetData(2, s) AndAlso DA.GetData(3, v) Then
        If Rhino.RhinoMath.IsValidDouble(a) AndAlso Rhino.RhinoMath.IsValidDouble(h) AndAlso Rhino.RhinoMath.IsValidDouble(s) AndAlso Rhino.RhinoMath.IsValidDouble(v) Then
          ' Same hue wrap as in the HSL component: for example, 1.25 becomes 0.25.
          If h < 0.0 OrElse h > 1.0 Then h = h Mod 1.0
          ' Moves a negative remainder into range: for example, -0.25 becomes 0.75.
          If h < 0.0 Then h = h + 1.0
          ' ColorHSV takes alpha first, then hue, saturation and value, and is cast to
          ' System.Drawing.Color.
          Dim col As Color = CType(New ColorHSV(a, h, s, v), Color)

          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{5958A658-20C2-4A2B-86BA-4D1B81BF5348}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return AHSV_24x24
      End Get
    End Property
  End Class

#End Region

#Region "XYZ - Colour constructors"

  ''' <summary>
  ''' Builds a colour from alpha and the three XYZ tristimulus values, with no wrapping or clamping
  ''' before construction.
  ''' </summary>
  Public Class Component_ColourXYZ
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩XYZ", "XYZ", "从浮点{XYZ}通道创建色彩(CIE 1931 spec)。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddNumberParameter("α", "A", "α通道(α被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("X", "X", "X刺激值(X被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("Y", "Y", "Y刺激值(y被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("Z", "Z", "Z刺激值(Z被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As Double = Double.NaN
      Dim x As Double = Double.NaN
      Dim y As Double = Double.NaN
      Dim z As Double = Double.NaN

      If DA.GetData(0, a) AndAlso DA.GetData(1, x) AndAlso DA.GetData(2, y) AndAlso DA.GetData(3, z) Then
        If Rhino.RhinoMath.IsValidDouble(a) AndAlso Rhino.RhinoMath.IsValidDouble(x) AndAlso Rhino.RhinoMath.IsValidDouble(y) AndAlso Rhino.RhinoMath.IsValidDouble(z) Then
          ' The channels are passed to ColorXYZ unchanged, and the conversion to an RGB colour
          ' happens in its cast to System.Drawing.Color.
          Dim col As Color = CType(New ColorXYZ(a, x, y, z), Color)
          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Primary section combined with the obscure flag, unlike the RGB, HSL and HSV components,
        ' which use primary alone.
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{77185DC2-2F18-469d-9686-00F5B6049195}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return XYZColor_24x24
      End Get
    End Property
  End Class

#End Region

#Region "CMYK - Colour constructors"

  ''' <summary>
  ''' Builds a colour from cyan, magenta, yellow and key channels. This model has no alpha input.
  ''' </summary>
  Public Class Component_ColourCMYK
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩CMYK", "CMYK", "从浮点{CMYK}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddNumberParameter("青", "C", "青色通道(青色被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("品红", "M", "品红通道(品红被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("黄", "Y", "黄色通道(黄色被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      ' All four channels default to 0.
      pManager.AddNumberParameter("黑", "K", "定位套版色(黑)通道(黑色被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim c As Double = Double.NaN
      Dim m As Double = Double.NaN
      Dim y As Double = Double.NaN
      Dim k As Double = Double.NaN

      If DA.GetData(0, c) AndAlso DA.GetData(1, m) AndAlso DA.GetData(2, y) AndAlso DA.GetData(3, k) Then
        If Rhino.RhinoMath.IsValidDouble(c) AndAlso Rhino.RhinoMath.IsValidDouble(m) AndAlso Rhino.RhinoMath.IsValidDouble(y) AndAlso Rhino.RhinoMath.IsValidDouble(k) Then
          ' ColorCMYK takes the four channels in C, M, Y, K order, and the cast produces the
          ' System.Drawing.Color.
          Dim col As Color = CType(New ColorCMYK(c, m, y, k), Color)
          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{17AF01A5-A846-4769-9478-DE1DF65A0AFA}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return CMYK_24x24
      End Get
    End Property
  End Class

#End Region

#Region "LAB - Colour constructors"

  ''' <summary>
  ''' Builds a colour from alpha, lightness and the two L*ab colour axes.
  ''' </summary>
  Public Class Component_ColourLAB
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("色彩L*ab", "L*AB", "从浮点{CIE L*ab}通道创建色彩。", "显示", "色彩")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddNumberParameter("α", "A", "α通道(α被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("明度", "L", "明度通道(明度被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.0)
      pManager.AddNumberParameter("A", "A", "第一个色彩通道(A被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 1.0)
      pManager.AddNumberParameter("B", "B", "相对的色彩通道(B被定义在区间{0.0到1.0}内)", GH_ParamAccess.item, 0.5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddColourParameter("色彩", "C", "产生的颜色", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As Double = Double.NaN
      Dim l As Double = Double.NaN
      ' The local a0 holds the first colour axis, because the name a is already used for alpha.
      Dim a0 As Double = Double.NaN
      Dim b As Double = Double.NaN

      If DA.GetData(0, a) AndAlso DA.GetData(1, l) AndAlso DA.GetData(2, a0) AndAlso DA.GetData(3, b) Then
        If Rhino.RhinoMath.IsValidDouble(a) AndAlso Rhino.RhinoMath.IsValidDouble(l) AndAlso Rhino.RhinoMath.IsValidDouble(a0) AndAlso Rhino.RhinoMath.IsValidDouble(b) Then
          ' The argument order is alpha, lightness, the first axis (a0) and the second axis (b).
          ' Swapping a and a0 here would treat the alpha value as a colour axis.
          Dim col As Color = CType(New ColorLAB(a, l, a0, b), Color)
          DA.SetData(0, col)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Like the XYZ component, this one combines the primary section with the obscure flag.
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{F922ED44-6E4A-44a0-8B4B-4B4A46BDFE29}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return CieLAB_24x24
      End Get
    End Property

  End Class

#End Region

End Namespace
