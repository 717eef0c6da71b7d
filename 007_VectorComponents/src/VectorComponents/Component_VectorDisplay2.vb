' Collects a start point, vector, colour and width for each iteration of a solution and draws each
' as an arrow in the Rhino viewport; it has no outputs. SolveInstance fills a shared list and
' bounding box, and the preview overrides read them afterwards. ClippingBox hands that box to the
' viewport, and DrawViewportWires walks the list to draw the arrows. Items that fail input
' retrieval or validation never enter the list.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms

Namespace VectorComponents
  Public Class Component_VectorDisplay2
    Inherits GH_Component

    Public Sub New()
      MyBase.New("向量显示 扩展", "VDisEx", "在视窗中预览向量。", "显示", "向量")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorDisplay2_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{11E95A7B-1E2C-4b66-BD95-FCAD51F8662A}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "向量的起点", GH_ParamAccess.item)
      pManager.AddVectorParameter("向量", "V", "要显示的向量", GH_ParamAccess.item)
      pManager.AddColourParameter("色彩", "C", "向量的色彩", GH_ParamAccess.item, Color.Black)
      pManager.AddIntegerParameter("宽度", "W", "向量直线的宽度", GH_ParamAccess.item, 2)

      pManager(0).Optional = True
      pManager(1).Optional = True
      pManager(2).Optional = True
      pManager(3).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      'nothing
    End Sub

    Private Structure DisplayVector
      Public Point As Point3d
      Public Vector As Vector3d
      Public Colour As Color
      Public Width As Integer
    End Structure
    Private m_vectors As List(Of DisplayVector)
    Private m_bounds As BoundingBox

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      ' The list and bounds are rebuilt only on the first iteration of each solution, so results
      ' from earlier solutions are dropped while later iterations append to the same list.
      If DA.Iteration = 0 Then
        m_vectors = New List(Of DisplayVector)
        m_bounds = BoundingBox.Empty
      End If
      Dim p_pt As Point3d = Point3d.Unset
      Dim p_vec As Vector3d = Vector3d.Unset
      Dim p_col As Color = Color.Black
      Dim p_wid As Integer = 1
      ' AndAlso stops at the first input that GetData cannot supply, so an item missing any input
      ' is skipped entirely.
      If DA.GetData(0, p_pt) AndAlso _
         DA.GetData(1, p_vec) AndAlso _
         DA.GetData(2, p_col) AndAlso _
         DA.GetData(3, p_wid) Then
        ' A zero-length vector, a fully transparent colour, or a width of zero or less is skipped
        ' rather than drawn.
        If p_pt.IsValid AndAlso _
         p_vec.IsValid AndAlso Not p_vec.IsZero AndAlso _
         p_col.A <> 0 AndAlso _
         p_wid > 0 Then
          Dim _disp_vec As New DisplayVector
          _disp_vec.Point = p_pt
          _disp_vec.Vector = p_vec
          _disp_vec.Colour = p_col
          _disp_vec.Width = p_wid
          m_vectors.Add(_disp_vec)
          ' Both the start point and the tip widen the bounds, so the whole arrow lies inside the
          ' clipping box.
          m_bounds.Union(p_pt)
          m_bounds.Union(p_pt + p_vec)
        End If
      End If

    End Sub

    ''' <summary>
    ''' Returns the box gathered while solving, which stays Empty when no vector passed the checks.
    ''' </summary>
    Public Overrides ReadOnly Property ClippingBox() As BoundingBox
      Get
        Return m_bounds
      End Get
    End Property
    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
      'nothing
    End Sub
    Public Overrides Sub DrawViewportWires(ByVal args As Grasshopper.Kernel.IGH_PreviewArgs)
      If Locked Then Return
      If m_vectors Is Nothing Then Return

      For Each v As DisplayVector In m_vectors
        Dim _colour As Color = v.Colour
        ' While the component is selected, every arrow is drawn in the selection colour instead of
        ' its own.
        If Attributes.Selected Then
          _colour = args.WireColour_Selected
        End If
        Dim _line As New Line(v.Point, v.Point + v.Vector)
        ' The arrowhead is a fifth of the line length; for example, a vector of length 10 gets a
        ' head of size 2.
        args.Display.DrawLineArrow(_line, _colour, v.Width, _line.Length * 0.2)
      Next
    End Sub

  End Class
End Namespace
