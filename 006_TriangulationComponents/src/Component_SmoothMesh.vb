' Smooths a mesh by repeatedly moving each vertex part of the way toward the average of its
' connected vertices. Vertices on naked edges can be pinned, and each vertex's total movement can
' be capped. SolveInstance collects and normalises the inputs, then runs the given number of
' passes. Within a pass, every vertex is computed from the previous pass's positions into a
' separate array. The final positions are written back as single-precision vertices, and the
' normals are recomputed. AveragePoint supplies the neighbour average, and SmoothPoint applies the
' strength and the displacement cap.
Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper
Imports Grasshopper.Kernel
Imports System
Imports System.Drawing
Public Class Component_SmoothMesh
    Inherits GH_Component

    ' ===============================================================
    '  CONSTRUCTOR    -    CONSTRUCTOR    -    CONSTRUCTOR
    ' ===============================================================
    Public Sub New()
        MyBase.New("平滑网格", "MSmooth", "平滑网格的顶点", "网格", "Util")
    End Sub

    ' ===============================================================
    '  IOPARAMS    -    IOPARAMS    -    IOPARAMS    -    IOPARAMS
    ' ===============================================================
#Region "IOParams"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.AddMeshParameter("网格", "M", "要平滑的网格", GH_ParamAccess.item)
        pManager.AddNumberParameter("强度", "S", "平滑强度(0.0=无,1.0=最大)", GH_ParamAccess.item, 0.5)
        pManager.AddBooleanParameter("跳过边缘", "N", "跳过边缘顶点", GH_ParamAccess.item, True)
        pManager.AddIntegerParameter("迭代", "I", "连续平滑步长数", GH_ParamAccess.item, 1)
        pManager.AddNumberParameter("界限", "L", "(可选)每点最大位移", GH_ParamAccess.item)
        ' Only the displacement limit may be omitted; the other four inputs have defaults.
        pManager(4).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddMeshParameter("网格", "M", "已平滑网格", GH_ParamAccess.item)
    End Sub

#End Region

    ' ===============================================================
    '  INSTANCE    -    INSTANCE    -    INSTANCE    -    INSTANCE
    ' ===============================================================
    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
        ' Variable declarations
        Dim mesh As Mesh = Nothing
        Dim strength As Double = 0.0 : Dim naked As Boolean = True
        ' The limit starts at Double.MaxValue, which marks "not supplied" and is later turned into
        ' -1 to disable the cap.
        Dim loops As Integer = 1 : Dim limit As Double = Double.MaxValue
        ' Input collection
        If Not DA.GetData(0, mesh) Then Return
        If Not DA.GetData(1, strength) Then Return
        If Not DA.GetData(2, naked) Then Return
        If Not DA.GetData(3, loops) Then Return
        DA.GetData(4, limit)
        ' Input evaluation
        If loops < 1 Then
            ' Counts below 1 are raised to 1 instead of being rejected, so at least one pass
            ' always runs.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "迭代数必须至少为1")
            loops = 1
        End If
        If limit <= 0.0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "限制必须为省略或大于零")
            ' A limit of -1 switches off clamping in SmoothPoint, which only clamps when the limit
            ' is greater than 0.
            limit = -1.0
        End If
        If limit = Double.MaxValue Then
            limit = -1.0
        End If
        ' Mesh processing
        Dim anchor(-1) As Boolean
        ' This gives one flag per vertex, true for vertices on naked edges, indexed like
        ' mesh.Vertices.
        anchor = mesh.GetNakedEdgePointStatus()
        Dim points() As Point3d
        points = mesh.Vertices.ToPoint3dArray()
        Dim newpoints() As Point3d
        ' newpoints is never changed inside the loop, so it keeps the original positions, and the
        ' limit caps total drift from the start rather than movement per pass.
        newpoints = points.Clone()
        ' Skeleton algorithm
        For j As Integer = 1 To loops
            ' Writing into a copy means every vertex in a pass averages the previous pass's
            ' positions, so the result does not depend on vertex order; skipped vertices keep
            ' their values from the copy.
            Dim XYpoints() As Point3d : XYpoints = points.Clone()
            For i As Integer = 0 To points.Count - 1
                ' Naked vertices are held only when N is true; with N false every vertex is
                ' smoothed.
                If naked And anchor(i) Then Continue For
                Dim vi() As Integer = Nothing
                vi = mesh.Vertices.GetConnectedVertices(i)
                ' Vertices with no connected vertices are left in place, which also keeps
                ' AveragePoint from dividing by zero.
                If vi Is Nothing OrElse vi.Length = 0 Then Continue For
                Dim target As Point3d : target = AveragePoint(points, vi)
                XYpoints(i) = SmoothPoint(points(i), target, newpoints(i), strength, limit)
            Next
            points = XYpoints
        Next
        ' Apply points back to mesh
        For l As Integer = 0 To points.Count - 1
            ' The mesh stores vertices as Point3f, so each coordinate is narrowed to Single and
            ' loses precision beyond float range.
            Dim x As Single = Convert.ToSingle(points(l).X)
            Dim y As Single = Convert.ToSingle(points(l).Y)
            Dim z As Single = Convert.ToSingle(points(l).Z)
            mesh.Vertices(l) = New Point3f(x, y, z)
        Next
        ' The normals are recomputed because moving the vertices changes the face orientations
        ' they were based on.
        mesh.Normals.ComputeNormals()
        ' Output evaluation
        DA.SetData(0, mesh)
    End Sub
    ''' <summary>
    ''' Sums the indexed vertices and divides by their count; for example, (0,0,0), (2,0,0) and
    ''' (1,3,0) average to (1,1,0). The vi array must be non-empty.
    ''' </summary>
    Private Function AveragePoint(ByVal vertices() As Point3d, ByVal vi() As Integer) As Point3d
        Dim point As Point3d : point = Point3d.Origin
        For j As Integer = 0 To vi.Length - 1
            point += vertices(vi(j))
        Next
        point /= vi.Length
        Return point
    End Function
    ''' <summary>
    ''' Moves location the fraction strength toward target, then, if limit is positive, clamps the
    ''' move so it stays within limit of anchor. For example, location (0,0,0), target (4,0,0) and
    ''' strength 0.5 give (2,0,0); with anchor (0,0,0) and limit 1 the distance of 2 is cut back to
    ''' (1,0,0). Strength is used as given, without clamping.
    ''' </summary>
    Private Function SmoothPoint(ByVal location As Point3d, ByVal target As Point3d, ByVal anchor As Point3d, ByVal strength As Double, ByVal limit As Double) As Point3d
        Dim v As Vector3d : v = strength * (target - location)
        location += v
        If limit > 0.0 Then
            Dim w As Vector3d : w = location - anchor
            If w.Length > limit Then
                w.Unitize()
                w *= limit
                location = anchor + w
            End If
        End If
        Return location
    End Function

    ' ===============================================================
    '  MISC    -    MISC    -    MISC    -    MISC    -    MISC
    ' ===============================================================
#Region "Misc"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' This component goes in the secondary section with the obscure flag, unlike the
            ' triangulation components.
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' Saved definitions reference the component by this identifier, so it has to stay the
            ' same.
            Return New Guid("{E45AA4A0-E40D-421c-A335-5185DD131836}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.MeshSmooth_24x24
        End Get
    End Property

#End Region

End Class
