' Finds up to G nearest neighbours for each input point using full three-dimensional distance,
' within optional minimum and maximum radii, and outputs connecting lines and neighbour indices.
' SolveInstance turns the points into a Node3List through TwoDUtil.MapPointsToPlane with world XY
' and builds a Node3Tree. It then issues one Node3Proximity query per node. Lines and indices for
' point i land in matching branches that end in i, so the two outputs correspond item for item.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry

Imports System
Imports System.Drawing

Public Class Component_Proximity3D
    Inherits GH_Component

    ' ===============================================================
    '  CONSTRUCTOR    -    CONSTRUCTOR    -    CONSTRUCTOR
    ' ===============================================================
    Public Sub New()
        MyBase.New("接近度3D", "Prox", "搜索点列表内的三维接近度", "网格", "三角剖分")
    End Sub

    ' ===============================================================
    '  IOPARAMS    -    IOPARAMS    -    IOPARAMS    -    IOPARAMS
    ' ===============================================================
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "输入的点", GH_ParamAccess.list)
        pManager.AddIntegerParameter("群组", "G", "要查找的最相近点的最大数值", GH_ParamAccess.item, 5)
        pManager.AddNumberParameter("最小半径", "R-", "(可选)最小搜索半径", GH_ParamAccess.item)
        pManager.AddNumberParameter("最大半径", "R+", "(可选)最大搜索半径", GH_ParamAccess.item)
        ' Input indices here are one lower than in the 2D component because there is no plane
        ' input, so the radii sit at 2 and 3.
        pManager(2).Optional = True
        pManager(3).Optional = True
    End Sub

    ' ===============================================================
    '  IOPARAMS    -    IOPARAMS    -    IOPARAMS    -    IOPARAMS
    ' ===============================================================
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddLineParameter("链接", "L", "接近度链接", GH_ParamAccess.tree)
        pManager.AddIntegerParameter("拓扑", "T", "接近度拓扑", GH_ParamAccess.tree)
    End Sub

    ' ===============================================================
    '  INSTANCE    -    INSTANCE    -    INSTANCE    -    INSTANCE
    ' ===============================================================
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        ' Variable declarations
        Dim groupSize As Integer
        Dim minimumDistance As Double
        Dim maximumDistance As Double
        ' Input collection
        If Not DA.GetData(1, groupSize) Then Exit Sub
        ' If the optional radii are not supplied, GetData leaves these sentinels untouched and the
        ' range stays open on that side.
        minimumDistance = Double.MinValue
        maximumDistance = Double.MaxValue
        DA.GetData(2, minimumDistance)
        DA.GetData(3, maximumDistance)
        Dim points As New List(Of GH_Point)
        If Not DA.GetDataList(0, points) Then Exit Sub
        ' Node processing
        Dim x_form As New Transform
        Dim ix_form As New Transform
        Dim nodes As Node3List = Nothing
        ' The plane is always world XY because this component has no plane input.
        If Not TwoDUtil.MapPointsToPlane(points, Plane.WorldXY, x_form, ix_form, nodes) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
            Exit Sub
        End If
        ' The tree is built with a fixed third argument of 10, independent of the group size G.
        Dim tree As Node3Tree = nodes.CreateTree(0.0, False, 10)
        ' Output construction
        If TypeOf tree Is Node3Tree Then
            Dim lines As DataTree(Of GH_Line) : lines = New DataTree(Of GH_Line)
            Dim ints As DataTree(Of GH_Integer) : ints = New DataTree(Of GH_Integer)
            Dim topPath As GH_Path : topPath = DA.ParameterTargetPath(0)
            For i As Integer = 0 To nodes.Count - 1
                ' Point i's results go to the target path extended by i; for example, {0} becomes
                ' {0;7} for point 7.
                Dim path As GH_Path = topPath.AppendElement(i)
                ' Branches are ensured up front so that neighbourless points still appear as empty
                ' branches in both outputs.
                lines.EnsurePath(path)
                ints.EnsurePath(path)
                Dim prox As Node3Proximity : prox = New Node3Proximity(nodes.Node(i), i, groupSize, minimumDistance, maximumDistance)
                ' The tree fills prox.IndexList with at most groupSize indices of nearby nodes
                ' that fall within the radius bounds.
                tree.SolveProximity(prox)
                If prox.CurrentCount = 0 Then Continue For
                For Each int_id As Integer In prox.IndexList
                    ' Lines join the original input points, and int_id doubles as the index into
                    ' the points list for the far end.
                    Dim link As GH_Line = New GH_Line(New Line(points(i).Value, points(int_id).Value))
                    lines.Add(link, path)
                    ints.Add(New GH_Integer(int_id), path)
                Next
            Next
            DA.SetDataTree(0, lines)
            DA.SetDataTree(1, ints)
        End If
    End Sub

    ' ===============================================================
    '  MISC    -    MISC    -    MISC    -    MISC    -    MISC
    ' ===============================================================
#Region "Misc"

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
     Get
        ' The component sits in the tertiary section with the obscure flag.
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
     End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
     Get
        ' This persistent identity is what saved definitions refer to, so it must never change.
        Return New Guid("{E504D619-4467-437a-92FA-C6822D16B066}")
     End Get
  End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.Proximity3D_24x24
        End Get
    End Property
#End Region

End Class
