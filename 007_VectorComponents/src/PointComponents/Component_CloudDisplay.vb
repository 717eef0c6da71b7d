' Draws lists of points as sprite clouds in the Rhino viewport and produces no output data.
' BeforeSolveInstance clears the per-solution clouds, sizes and clipping box. Each SolveInstance
' call checks one point list, colour list and size, then appends one draw list and its size at
' matching indices. DrawViewportMeshes later draws every stored cloud with the sprite picked by
' m_spriteType. The context menu changes that sprite, records undo, updates the canvas message and
' redraws, and Write/Read save and restore the choice.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports System.Windows.Forms

Namespace PointComponents
  Public Class Component_CloudDisplay
    Inherits GH_Component

    ''' <summary>
    ''' Sprite selector shared by drawing, menu, message and file I/O: 1 picks the blurry bitmap,
    ''' and any other value draws with the fuzzy one.
    ''' </summary>
    Private m_spriteType As Integer = 0
    ''' <summary>
    ''' Both sprite bitmaps are created on first draw and then reused by later redraws.
    ''' </summary>
    Private m_fuzzySprite As Rhino.Display.DisplayBitmap
    Private m_blurrySprite As Rhino.Display.DisplayBitmap

    ''' <summary>
    ''' m_clouds and m_sizes are parallel lists: the size at index i belongs to the cloud at index
    ''' i, so they must be appended together.
    ''' </summary>
    Private m_clouds As List(Of Rhino.Display.DisplayBitmapDrawList)
    Private m_sizes As List(Of Single)
    ''' <summary>
    ''' Union of every valid point from all iterations of the current solution; reported as the
    ''' preview clipping box.
    ''' </summary>
    Private m_clippingbox As Rhino.Geometry.BoundingBox

    Public Sub New()
      MyBase.New("云显示", "云", "将一组点绘制为毛绒云", "显示", "预览")
      ' Sets the message at construction so the canvas shows the sprite mode before any file is
      ' read.
      UpdateMessage()
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.CloudDisplay_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New System.Guid("{059B72B0-9BB3-4542-A805-2DCD27493164}")
      End Get
    End Property
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "每一点的位置", GH_ParamAccess.list)
      pManager.AddColourParameter("色彩", "C", "每一点的色彩", GH_ParamAccess.list, Color.DeepPink)
      pManager.AddNumberParameter("尺寸", "S", "每一点的尺寸", GH_ParamAccess.item, 1.0)
      pManager.HideParameter(0)
      ' All three inputs are optional; colour and size still fall back to their registered
      ' defaults when unconnected.
      pManager(0).Optional = True
      pManager(1).Optional = True
      pManager(2).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      ' Does not use output params
    End Sub
    ''' <summary>
    ''' Runs once before all iterations of a solution, so clouds, sizes and bounds from the previous
    ''' solution are dropped here rather than in SolveInstance.
    ''' </summary>
    Protected Overrides Sub BeforeSolveInstance()
      m_clouds = New List(Of Rhino.Display.DisplayBitmapDrawList)()
      m_sizes = New List(Of Single)()
      m_clippingbox = Rhino.Geometry.BoundingBox.Empty
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      ' Read input
      Dim pts As New List(Of Rhino.Geometry.Point3d)()
      Dim cols As New List(Of Color)()
      Dim siz As Double
      ' If any input can't be read, this iteration ends without adding a cloud.
      If Not DA.GetDataList(0, pts) Then Return
      If Not DA.GetDataList(1, cols) Then Return
      If Not DA.GetData(2, siz) Then Return

      ' Massage input
      If siz <= 0.0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "尺寸必须为正数")
        Return
      End If
      If pts.Count = 0 Then Return
      ' A single colour is repeated to match the points, e.g. 5 points and 1 colour become 5
      ' copies of that colour; any other mismatch, such as 5 points and 2 colours, is an error.
      If pts.Count <> cols.Count Then
        If cols.Count = 1 Then
          While cols.Count <> pts.Count
            cols.Add(cols(0))
          End While
        Else
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你必须提供相同量的颜色和点")
          Return
        End If
      End If

      ' Clean up garbage and compute clipping box
      For i = pts.Count - 1 To 0 Step -1
        If Not pts(i).IsValid Then
          pts.RemoveAt(i)
          cols.RemoveAt(i)
        Else
          m_clippingbox.Union(pts(i))
        End If
      Next
      ' Every point may have been invalid, leaving nothing to draw.
      If pts.Count = 0 Then Return

      ' Create cloud and store it for later drawing
      Dim cloud = New Rhino.Display.DisplayBitmapDrawList()
      cloud.MaximumCachedSortLists = 200
      cloud.SetPoints(pts, cols)
      m_clouds.Add(cloud)
      ' Stored at the same index as the cloud just added.
      m_sizes.Add(Convert.ToSingle(siz))
    End Sub
    Public Overrides ReadOnly Property ClippingBox As Rhino.Geometry.BoundingBox
      Get
        Return m_clippingbox
      End Get
    End Property
    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
      MyBase.DrawViewportMeshes(args)
      ' Nothing is stored before the first solution runs.
      If m_clouds Is Nothing Then Return
      Dim sprite As Rhino.Display.DisplayBitmap = Nothing
      Select Case m_spriteType
        Case 1
          If m_blurrySprite Is Nothing Then m_blurrySprite = New Rhino.Display.DisplayBitmap(My.Resources.BlurrySprite_64x64)
          sprite = m_blurrySprite
        Case Else
          If m_fuzzySprite Is Nothing Then m_fuzzySprite = New Rhino.Display.DisplayBitmap(My.Resources.FuzzySprite_64x64)
          sprite = m_fuzzySprite
      End Select
      For i = 0 To m_clouds.Count - 1
        args.Display.DrawSprites(sprite, m_clouds(i), m_sizes(i), True)
      Next
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
      GH_DocumentObject.Menu_AppendItem(menu, "毛绒一点(&F)", AddressOf Menu_FuzzySpriteClicked, True, m_spriteType = 0)
      GH_DocumentObject.Menu_AppendItem(menu, "模糊一点(&B)", AddressOf Menu_BlurrySpriteClicked, True, m_spriteType = 1)
    End Sub
    Private Sub Menu_FuzzySpriteClicked(sender As Object, e As EventArgs)
      ' Choosing the sprite already in use does nothing, so no redundant undo record or redraw is
      ' made.
      If m_spriteType <> 0 Then
        RecordUndoEvent("毛绒小精灵")
        m_spriteType = 0
        UpdateMessage()
        ' Only the display changes, so a redraw is enough and no new solution is started.
        Grasshopper.Instances.RedrawAll()
      End If
    End Sub
    Private Sub Menu_BlurrySpriteClicked(sender As Object, e As EventArgs)
      If m_spriteType <> 1 Then
        RecordUndoEvent("模糊小精灵")
        m_spriteType = 1
        UpdateMessage()
        Grasshopper.Instances.RedrawAll()
      End If
    End Sub
    ''' <summary>
    ''' Any sprite value other than 0 or 1 clears the message.
    ''' </summary>
    Private Sub UpdateMessage()
      Select Case m_spriteType
        Case 0
          Message = "毛绒"
        Case 1
          Message = "模糊"
        Case Else
          Message = Nothing
      End Select
    End Sub
    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetInt32("SpriteType", m_spriteType)
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' Reset before reading so that the fuzzy sprite is the default when the file has no
      ' SpriteType entry.
      m_spriteType = 0
      reader.TryGetInt32("SpriteType", m_spriteType)
      UpdateMessage()
      Return MyBase.Read(reader)
    End Function
  End Class
End Namespace
