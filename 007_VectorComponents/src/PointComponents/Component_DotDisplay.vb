' Previews one coloured sphere per input point, using the size input as its radius, and bakes the
' combined sphere mesh. Each SolveInstance iteration records a Dot and grows the clipping box.
' BeforeSolveInstance starts a new process id and clears the old mesh and dots, and
' AfterSolveInstance builds the mesh either at full density on the solution thread (Greedy) or
' coarsely first and then in detail on a low-priority background thread. m_processId is the shared
' token that lets an outdated build abandon its work once a newer solution starts. Displays
' without shading draw view-aligned circles instead.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

Namespace PointComponents
  Public Class Component_DotDisplay
    Inherits GH_Component

    Public Sub New()
      MyBase.New("圆点显示", "Dots", "绘制一组已着色圆点", "显示", "预览")
      UpdateMessage()
    End Sub

    ''' <summary>
    ''' One record per successful iteration; Size serves as both the sphere radius and the circle
    ''' radius.
    ''' </summary>
    Private Class Dot
      Public Point As Rhino.Geometry.Point3d
      Public Colour As Color
      Public Size As Double
    End Class

    Private m_dots As List(Of Dot)
    Private m_clippingbox As Rhino.Geometry.BoundingBox
    ''' <summary>
    ''' Token for the current solution; each mesh build compares it with its own copy and stops when
    ''' they differ.
    ''' </summary>
    Private m_processId As Guid
    ''' <summary>
    ''' Replaced only by a build whose id still matches, and disposed at the start of every
    ''' solution.
    ''' </summary>
    Private m_displayMesh As Rhino.Geometry.Mesh

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.DotDisplay_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{6B1BD8B2-47A4-4AA6-A471-3FD91C62A486}")
      End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "圆点位置", GH_ParamAccess.item)
      pManager.AddColourParameter("色彩", "C", "圆点色彩", GH_ParamAccess.item, Color.Black)
      pManager.AddNumberParameter("尺寸", "S", "圆点尺寸", GH_ParamAccess.item, 1.0)

      pManager.HideParameter(0)
      AssignMolecule1()
    End Sub
    Private Sub AssignMolecule1()
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      ' Does not use output params
    End Sub
    Protected Overrides Sub BeforeSolveInstance()
      ' A new id is set first so that a background build from the previous solution sees the
      ' change and discards its result.
      m_processId = Guid.NewGuid()
      If Not m_displayMesh Is Nothing Then
        m_displayMesh.Dispose()
        m_displayMesh = Nothing
      End If
      m_dots = New List(Of Dot)()
      m_clippingbox = Rhino.Geometry.BoundingBox.Empty
    End Sub
    Protected Overrides Sub AfterSolveInstance()
      ' Greedy builds the full-density mesh (30) synchronously. Otherwise a coarse mesh (3) is
      ' available at once, and the parameterless overload rebuilds at density 30 in the background
      ' and redraws when it is done.
      If Greedy Then
        CreateMesh(30, m_processId, False)
      Else
        CreateMesh(3, m_processId, False)
        ' A background thread doesn't keep the process alive, and lowest priority keeps the UI
        ' responsive while the detailed mesh builds.
        Dim t = New Thread(AddressOf CreateMesh)
        With t
          .IsBackground = True
          .Priority = ThreadPriority.Lowest
        End With
        t.Start()
      End If
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim point = Rhino.Geometry.Point3d.Unset
      Dim colour = Color.Black
      Dim sz = 1.0
      If Not DA.GetData(0, point) Then Return
      If Not DA.GetData(1, colour) Then Return
      If Not DA.GetData(2, sz) Then Return
      ' Zero and negative sizes are rejected.
      If sz <= 0.0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "尺寸必须大于零。")
        Return
      End If
      Dim dot As New Dot()
      dot.Point = point
      dot.Colour = colour
      dot.Size = sz
      m_dots.Add(dot)
      ' The box extends sz along each axis from the point, enough to enclose a sphere of radius
      ' sz; e.g. point (0,0,0) with size 2 adds (-2,-2,-2) to (2,2,2).
      Dim bbox As New Rhino.Geometry.BoundingBox(point - New Rhino.Geometry.Vector3d(sz, sz, sz), point + New Rhino.Geometry.Vector3d(sz, sz, sz))
      m_clippingbox.Union(bbox)
    End Sub
    ''' <summary>
    ''' Thread entry point; it uses whatever m_processId is current when the thread runs.
    ''' </summary>
    Private Sub CreateMesh()
      CreateMesh(30, m_processId, True)
    End Sub
    ''' <summary>
    ''' density and 2 * density are the two counts passed to CreateFromSphere, so 3 gives a coarse
    ''' sphere and 30 a smooth one.
    ''' </summary>
    Private Sub CreateMesh(density As Integer, id As Guid, redraw As Boolean)
      If m_processId <> id Then Return

      ' Create a bunch of spheres in a mesh
      Dim mesh As Rhino.Geometry.Mesh = Nothing
      ' Local copy of the list reference, so a new solution assigning a fresh m_dots list doesn't
      ' change the list being iterated.
      Dim sourceData = m_dots
      If sourceData IsNot Nothing Then
        ' An empty dot list gives an empty array and therefore an empty combined mesh.
        Dim meshes(sourceData.Count - 1) As Rhino.Geometry.Mesh
        For i = 0 To sourceData.Count - 1
          Dim dot = sourceData(i)
          ' Checked for each dot so an outdated build stops early, disposing the spheres it has
          ' made so far.
          If m_processId <> id Then
            For j = 0 To i - 1
              If meshes(j) IsNot Nothing Then meshes(j).Dispose()
            Next
            Return
          End If
          Dim sphere As New Rhino.Geometry.Sphere(dot.Point, dot.Size)
          meshes(i) = Rhino.Geometry.Mesh.CreateFromSphere(sphere, 2 * density, density)
          ' Each sphere is coloured uniformly, so the appended mesh carries per-dot vertex colours
          ' for DrawMeshFalseColors.
          meshes(i).VertexColors.CreateMonotoneMesh(dot.Colour)
        Next
        mesh = New Rhino.Geometry.Mesh()
        mesh.Append(meshes)
      End If
      ' A solution that started after the last check must keep its own mesh.
      If m_processId <> id Then
        If mesh IsNot Nothing Then mesh.Dispose()
        Return
      End If
      m_displayMesh = mesh

      ' Redraw viewport
      If redraw Then
        ' The redraw is sent to the UI thread because this code may be running on the background
        ' thread.
        Dim doc As Rhino.RhinoDoc = Rhino.RhinoDoc.ActiveDoc
        If Not doc Is Nothing Then
          Rhino.RhinoApp.InvokeOnUiThread(Sub()
                                            doc.Views.Redraw()
                                          End Sub)
        End If
      End If
    End Sub

    ''' <summary>
    ''' False by default, meaning lazy; saved under the ImmediatePreview key.
    ''' </summary>
    Public Property Greedy As Boolean = False

    Private Sub UpdateMessage()
      If Greedy Then
        Message = "贪婪"
      Else
        Message = "懒惰"
      End If
    End Sub
    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As ToolStripDropDown)
      ' The item is checked when not greedy; clicking it toggles Greedy.
      Dim mi As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "懒惰(&L)", AddressOf Menu_ImmediateClicked, True, Not Greedy)
      mi.ToolTipText = "在解算中计算高质量预览。"
    End Sub
    Private Sub Menu_ImmediateClicked(sender As Object, e As EventArgs)
      If Greedy Then
        RecordUndoEvent("懒惰")
      Else
        RecordUndoEvent("贪婪")
      End If
      ' Only the message and canvas are refreshed here; the new mode applies when the next
      ' solution reaches AfterSolveInstance.
      Greedy = Not Greedy
      UpdateMessage()
      Grasshopper.Instances.InvalidateCanvas()
    End Sub
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetBoolean("ImmediatePreview", Greedy)
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Greedy = reader.GetBoolean("ImmediatePreview")
      UpdateMessage()
      Return MyBase.Read(reader)
    End Function
    Public Overrides ReadOnly Property ClippingBox() As Rhino.Geometry.BoundingBox
      Get
        Return m_clippingbox
      End Get
    End Property
    Public Overrides Sub DrawViewportWires(ByVal args As IGH_PreviewArgs)
      MyBase.DrawViewportWires(args)
      ' Without shading the mesh isn't drawn, so a circle of radius Size is drawn through each dot
      ' on a plane parallel to the view's near frustum plane.
      If Not args.Display.SupportsShading AndAlso Not m_dots Is Nothing Then
        Dim viewXAxis = Rhino.Geometry.Plane.WorldXY
        args.Viewport.GetFrustumNearPlane(viewXAxis)
        For Each dot In m_dots
          Dim circle As New Rhino.Geometry.Circle(viewXAxis, dot.Point, dot.Size)
          args.Display.DrawCircle(circle, dot.Colour, args.DefaultCurveThickness)
        Next
      End If
    End Sub
    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
      MyBase.DrawViewportMeshes(args)
      If args.Display.SupportsShading AndAlso Not m_displayMesh Is Nothing Then
        args.Display.DrawMeshFalseColors(m_displayMesh)
      End If
    End Sub
    ''' <summary>
    ''' Bakes the current combined mesh as one object; in lazy mode this may still be the coarse
    ''' mesh if the background build hasn't finished.
    ''' </summary>
    Public Overrides Sub BakeGeometry(doc As Rhino.RhinoDoc, att As Rhino.DocObjects.ObjectAttributes, ByVal obj_ids As List(Of Guid))
      If Not m_displayMesh Is Nothing Then
        Dim guid = doc.Objects.AddMesh(m_displayMesh, att)
        obj_ids.Add(guid)
      End If
    End Sub
    Public Overrides Sub AppendRenderGeometry(args As GH_RenderArgs)
      ' Not implemented (geometry just won't render).
    End Sub
  End Class

End Namespace
