' Previews anchored vectors as arrows in the Rhino viewport and has no outputs. SolveInstance
' clears its caches on the first iteration, then stores one Line per valid anchor/vector pair and
' grows a shared bounding box. DrawViewportWires draws those lines using the selection colour,
' per-length gradient colours built lazily, or the plain wire colour. The context menu changes
' arrowhead mode, arrowhead sizes and gradient settings. Write and Read persist those settings.
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Display
Imports Grasshopper.Kernel.Special
Imports Grasshopper.GUI.Gradient
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.GUI.Base
Imports Grasshopper.GUI
Imports Rhino.Geometry
Imports System.Drawing.Drawing2D

Namespace VectorComponents
Public Class Component_VectorDisplay
  Inherits GH_Component


#Region "Gradient Support"

  ''' <summary>
  ''' May become Nothing after Read; the Gradient property recreates the default on demand, so go
  ''' through it rather than this field.
  ''' </summary>
  Protected m_gradient As New GH_Gradient
  Protected m_applyGradient As Boolean = False

  Public Property Gradient() As GH_Gradient
    Get
      If m_gradient Is Nothing Then
        CreateDefaultGradient()
      End If
      Return m_gradient
    End Get
    Set(value As GH_Gradient)
      m_gradient = value
    End Set
  End Property

  Public Property ApplyGradient() As Boolean
    Get
      Return m_applyGradient
    End Get
    Set(value As Boolean)
      m_applyGradient = value
    End Set
  End Property

  ''' <summary>
  ''' The shortest vectors map to red at 0, the midpoint to orange, and the longest to green at 1.
  ''' </summary>
  Private Sub CreateDefaultGradient()
    m_gradient = New GH_Gradient
    m_gradient.AddGrip(0, Color.Red)
    m_gradient.AddGrip(0.5, Color.Orange)
    m_gradient.AddGrip(1, Color.LawnGreen)
  End Sub


#End Region

  ''' <summary>
  ''' Union of every stored line's box; ClippingBox adds it so the viewport's clipping planes do not
  ''' cut the arrows off.
  ''' </summary>
  Private m_clipping As BoundingBox = BoundingBox.Empty

  Public Sub New()
    MyBase.New("向量显示", "VDis", "在视窗中预览向量。", "显示", "向量")
    Call CreateDefaultGradient()
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPointParameter("锚点", "A", "预览向量的锚点", GH_ParamAccess.item)
    pManager.AddVectorParameter("向量", "V", "要预览的向量", GH_ParamAccess.item)
    pManager(0).Optional = True
    pManager(1).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
  End Sub

  ''' <summary>
  ''' m_colours, once built, is index-parallel to m_vectors.
  ''' </summary>
  Private m_vectors As New List(Of Line)
  Private m_colours As New List(Of Color)
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    ' Iteration 0 starts a new solution. Resetting m_colours to Nothing forces gradient colours to
    ' be rebuilt for the new lines at draw time.
    If DA.Iteration = 0 Then
      m_clipping = BoundingBox.Empty
      m_colours = Nothing
      m_vectors = New List(Of Line)
    End If
    Dim A As Point3d = Point3d.Unset
    Dim V As Vector3d = Vector3d.Unset
    ' Both inputs are optional, so a missing or invalid item just skips this iteration without
    ' adding a line.
    If Not DA.GetData(0, A) OrElse Not DA.GetData(1, V) Then Return
    If Not A.IsValid OrElse Not V.IsValid Then Return

    'Store data
    Dim vector As New Line(A, A + V)
    m_vectors.Add(vector)
    m_clipping.Union(vector.BoundingBox)
  End Sub

#Region "Menu Items"

  ''' <summary>
  ''' Mode 0 uses Rhino's default head size, 1 uses m_screenSize pixels, and 2 uses m_relativeSize
  ''' as a fraction of line length.
  ''' </summary>
  Private m_arrowHeadMode As Integer = 0
  Private m_screenSize As Double = 15
  Private m_relativeSize As Double = 0.1

  Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
    Dim subItem As System.Windows.Forms.ToolStripMenuItem = Menu_AppendItem(menu, "箭头(&A)")

    Dim itemDef As System.Windows.Forms.ToolStripMenuItem = Menu_AppendItem(subItem.DropDown, "默认尺寸(&D)", AddressOf Menu_DefaultDisplayClicked, My.Resources.VectorDisplayDefaultSizeMenuIcon_20x20, True, m_arrowHeadMode = 0)
    Dim itemScr As System.Windows.Forms.ToolStripMenuItem = Menu_AppendItem(subItem.DropDown, "屏幕尺寸(&S)", AddressOf Menu_ScreenDisplayClicked, My.Resources.VectorDisplayScreenSizeMenuIcon_20x20, True, m_arrowHeadMode = 1)
    Dim itemRel As System.Windows.Forms.ToolStripMenuItem = Menu_AppendItem(subItem.DropDown, "相对尺寸(&R)", AddressOf Menu_RelativeDisplayClicked, My.Resources.VectorDisplayRelativeSizeMenuIcon_20x20, True, m_arrowHeadMode = 2)
    itemDef.ToolTipText = "箭头显示尺寸是从Rhino设置继承的。"
    itemScr.ToolTipText = "箭头显示尺寸在屏幕空间中是一个常量。"
    itemRel.ToolTipText = "箭头显示尺寸是向量长度的一小部分。"

    Menu_AppendSeparator(subItem.DropDown)
    ' New scrollers are built each time the menu opens, so their Tag starts as Nothing and each
    ' opening gets fresh undo grouping.
    Dim numSizeScreen As New GH_DigitScroller
    numSizeScreen.MinimumValue = 3
    numSizeScreen.MaximumValue = 1000
    numSizeScreen.Digits = 4
    numSizeScreen.DecimalPlaces = 0
    numSizeScreen.AllowRadixDrag = False
    numSizeScreen.AllowTextInput = True
    numSizeScreen.DigitAlign = GH_DigitAlign.Over
    numSizeScreen.Prefix = "屏幕"
    numSizeScreen.Suffix = "pix"
    numSizeScreen.Value = m_screenSize
    numSizeScreen.Height = 20
    numSizeScreen.Width = 150
    ' The scroller value is stored directly in m_relativeSize and passed unchanged to DrawArrow.
    Dim numSizeWorld As New GH_DigitScroller
    numSizeWorld.MinimumValue = 0.001D
    numSizeWorld.MaximumValue = 1.0D
    numSizeWorld.Digits = 4
    numSizeWorld.DecimalPlaces = 3
    numSizeWorld.AllowRadixDrag = False
    numSizeWorld.AllowTextInput = True
    numSizeWorld.DigitAlign = GH_DigitAlign.Over
    numSizeWorld.Prefix = "相对"
    numSizeWorld.Suffix = "%"
    numSizeWorld.Value = m_relativeSize
    numSizeWorld.Height = 20
    numSizeWorld.Width = 150

    AddHandler numSizeScreen.ValueChanged, AddressOf Menu_ScreenSizeChanged
    Menu_AppendCustomItem(subItem.DropDown, numSizeScreen, Nothing, True, 150, False)
    AddHandler numSizeWorld.ValueChanged, AddressOf Menu_RelativeSizeChanged
    Menu_AppendCustomItem(subItem.DropDown, numSizeWorld, Nothing, True, 150, False)

    Menu_AppendItem(menu, "应用渐变(&A)", AddressOf Menu_ApplyGradientClicked, True, m_applyGradient)
    Menu_AppendItem(menu, "渐变(&G)…", AddressOf Menu_GradientClicked)
  End Sub

  ''' <summary>
  ''' Mode and size changes affect only drawing, so a redraw suffices and no solution is expired.
  ''' Without an active document there is nothing to redraw.
  ''' </summary>
  Private Shared Sub SafeRedrawHelper()
    If RhinoDoc.ActiveDoc IsNot Nothing Then
      RhinoDoc.ActiveDoc.Views.Redraw()
    End If
  End Sub

  ''' <summary>
  ''' Clicking the already-active mode records no undo event and triggers no redraw.
  ''' </summary>
  Private Sub Menu_DefaultDisplayClicked(sender As Object, e As EventArgs)
    If m_arrowHeadMode <> 0 Then
      RecordUndoEvent("箭头模式")
      m_arrowHeadMode = 0
      SafeRedrawHelper()
    End If
  End Sub

  Private Sub Menu_ScreenDisplayClicked(sender As Object, e As EventArgs)
    If m_arrowHeadMode <> 1 Then
      RecordUndoEvent("箭头模式")
      m_arrowHeadMode = 1
      SafeRedrawHelper()
    End If
  End Sub

  Private Sub Menu_RelativeDisplayClicked(sender As Object, e As EventArgs)
    If m_arrowHeadMode <> 2 Then
      RecordUndoEvent("箭头模式")
      m_arrowHeadMode = 2
      SafeRedrawHelper()
    End If
  End Sub

  ''' <summary>
  ''' The first ValueChanged on a scroller stores its undo record in Tag, so a whole drag yields a
  ''' single undo entry instead of one per step.
  ''' </summary>
  Private Sub Menu_ScreenSizeChanged(sender As Object, e As GH_DigitScrollerEventArgs)
    Dim ctrl As Control = DirectCast(sender, Control)
    If ctrl.Tag Is Nothing Then
      ctrl.Tag = RecordUndoEvent("箭头尺寸")
    End If

    m_screenSize = CDbl(e.Value)
    ' A redraw is only needed when the current mode actually uses this size.
    If m_arrowHeadMode = 1 Then
      SafeRedrawHelper()
    End If
  End Sub

  Private Sub Menu_RelativeSizeChanged(sender As Object, e As GH_DigitScrollerEventArgs)
    Dim ctrl As Control = DirectCast(sender, Control)
    If ctrl.Tag Is Nothing Then
      ctrl.Tag = RecordUndoEvent("箭头尺寸")
    End If

    m_relativeSize = CDbl(e.Value)
    If m_arrowHeadMode = 2 Then
      SafeRedrawHelper()
    End If
  End Sub

  ''' <summary>
  ''' Expiring reruns SolveInstance, which resets m_colours, so turning the gradient off falls back
  ''' to the wire colour. Turning it on rebuilds the colours.
  ''' </summary>
  Private Sub Menu_ApplyGradientClicked(sender As Object, e As EventArgs)
    m_applyGradient = Not m_applyGradient
    ExpireSolution(True)
  End Sub

  ''' <summary>
  ''' Expiring afterwards discards the cached colours so the edited gradient takes effect.
  ''' </summary>
  Private Sub Menu_GradientClicked(sender As Object, e As EventArgs)
    Gradient.DisplayGradientEditor()
    ExpireSolution(True)
  End Sub

#End Region

#Region "Draw Methods"

  Public Overrides ReadOnly Property ClippingBox As BoundingBox
    Get
      Dim clip As BoundingBox = MyBase.ClippingBox
      clip.Union(m_clipping)
      Return clip
    End Get
  End Property

  Public Overrides Sub DrawViewportWires(args As IGH_PreviewArgs)
    MyBase.DrawViewportWires(args)
    ' Locked components draw nothing.
    If Locked Then Return
    If m_vectors Is Nothing OrElse m_vectors.Count = 0 Then Return

    ' Selection overrides the gradient, so every arrow uses the selected wire colour.
    If (Attributes.Selected) Then
      For i As Integer = 0 To m_vectors.Count - 1
        Select Case m_arrowHeadMode
          Case 1 : args.Display.DrawArrow(m_vectors(i), args.WireColour_Selected, m_screenSize, 0.0)
          Case 2 : args.Display.DrawArrow(m_vectors(i), args.WireColour_Selected, 0.0, m_relativeSize)
          Case Else : args.Display.DrawArrow(m_vectors(i), args.WireColour_Selected)
        End Select
      Next
      Return
    End If

    ' Colours are rebuilt only when the gradient is on and the cache is missing or its count no
    ' longer matches the lines.
    If m_applyGradient AndAlso (m_colours Is Nothing OrElse m_colours.Count <> m_vectors.Count) Then
      SetupGradientColours()
    End If

    If m_colours Is Nothing Then
      Dim colour As Color = args.WireColour
      For i As Integer = 0 To m_vectors.Count - 1
        Select Case m_arrowHeadMode
          Case 1 : args.Display.DrawArrow(m_vectors(i), colour, m_screenSize, 0.0)
          Case 2 : args.Display.DrawArrow(m_vectors(i), colour, 0.0, m_relativeSize)
          Case Else : args.Display.DrawArrow(m_vectors(i), colour)
        End Select
      Next
      Return
    End If

    For i As Integer = 0 To m_vectors.Count - 1
      Select Case m_arrowHeadMode
        Case 1 : args.Display.DrawArrow(m_vectors(i), m_colours(i), m_screenSize, 0.0)
        Case 2 : args.Display.DrawArrow(m_vectors(i), m_colours(i), 0.0, m_relativeSize)
        Case Else : args.Display.DrawArrow(m_vectors(i), m_colours(i))
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Lengths are normalized over [min, max]. For example, lengths 2, 4 and 6 map to 0, 0.5 and 1,
  ''' giving red, orange and green. When every length is equal, including a single vector, the
  ''' interval is a singleton and all arrows take the colour at 0.5.
  ''' </summary>
  Private Sub SetupGradientColours()
    Dim vectorLen As New List(Of Double)(m_vectors.Count)
    Dim minimumLen As Double = Double.MaxValue
    Dim maximumLen As Double = 0.0
    For i As Integer = 0 To m_vectors.Count - 1
      Dim length As Double = m_vectors(i).Length
      minimumLen = Math.Min(minimumLen, length)
      maximumLen = Math.Max(maximumLen, length)
      vectorLen.Add(length)
    Next
    m_colours = New List(Of Color)(m_vectors.Count)
    Dim rangeVector As New Interval(minimumLen, maximumLen)
    If rangeVector.IsSingleton Then
      Dim singletonColour As Color = Gradient.ColourAt(0.5)
      For i As Integer = 0 To vectorLen.Count - 1
        m_colours.Add(singletonColour)
      Next
    Else
      For i As Integer = 0 To vectorLen.Count - 1
        m_colours.Add(Gradient.ColourAt(rangeVector.NormalizedParameterAt(vectorLen(i))))
      Next
    End If
  End Sub

#End Region

#Region "Icon & Guid"
  ' <summary>
  ' Provides an Icon for every component that will be visible in the User Interface.
  ' Icons need to be 24x24 pixels.
  ' </summary>
  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.VectorDisplay_24x24
    End Get
  End Property

  ' <summary>
  ' Each component must have a unique Guid to identify it. 
  ' It is vital this Guid doesn't change otherwise old ghx files 
  ' that use the old ID will partially fail during loading.
  ' </summary>
  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{2A3F7078-2E25-4dd4-96F7-0EFB491BD61C}")
    End Get
  End Property
#End Region

  ''' <summary>
  ''' Reading through the Gradient property ensures a gradient chunk is always written, even if the
  ''' field was Nothing.
  ''' </summary>
  Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
    writer.SetInt32("ArrowHeadMode", m_arrowHeadMode)
    writer.SetDouble("HeadScreenSize", m_screenSize)
    writer.SetDouble("HeadRelativeSize", m_relativeSize)
    writer.SetBoolean("ApplyGradient", m_applyGradient)
    Dim ghc_writer As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("Gradient")
    Gradient.Write(ghc_writer)
    Return MyBase.Write(writer)
  End Function
 
  ''' <summary>
  ''' Defaults are set first because TryGet leaves the value untouched when a key is absent, so
  ''' files lacking a key keep the defaults. The gradient stays Nothing unless a chunk exists, and
  ''' the property recreates the default lazily.
  ''' </summary>
  Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
    m_screenSize = 15
    m_relativeSize = 0.1
    m_arrowHeadMode = 0
    m_applyGradient = False
    m_gradient = Nothing
    reader.TryGetBoolean("ApplyGradient", m_applyGradient)
    reader.TryGetInt32("ArrowHeadMode", m_arrowHeadMode)
    reader.TryGetDouble("HeadScreenSize", m_screenSize)
    reader.TryGetDouble("HeadRelativeSize", m_relativeSize)
    If reader.ChunkExists("Gradient") Then
      m_gradient = New GH_Gradient
      m_gradient.Read(reader.FindChunk("Gradient"))
    End If

    Return MyBase.Read(reader)
  End Function

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

End Class
End Namespace
