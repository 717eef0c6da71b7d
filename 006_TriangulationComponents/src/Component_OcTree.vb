' Builds a three-dimensional octree over a list of points and outputs each leaf as a box, plus the
' points held by each occupied leaf. SolveInstance reads the points, the square-leaf flag and the
' per-leaf count, and rejects a list with no non-null points. It then turns the points into a
' Node3List through TwoDUtil.MapPointsToPlane with world XY and builds a Node3Tree from it. Two
' leaf visitors walk that same tree one after the other. LeafAction_Box writes one box per leaf,
' and LeafAction_Points writes each occupied leaf's points into its own numbered branch.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry

Imports System
Imports System.Drawing

Public Class Component_OcTree
    Inherits GH_Component

    ' ===============================================================
    '  CONSTRUCTOR    -    CONSTRUCTOR    -    CONSTRUCTOR
    ' ===============================================================
    Public Sub New()
        ' The arguments are the display name, the nickname, the description, and then the category
        ' and subcategory tabs under which Grasshopper lists the component.
        MyBase.New("八叉树", "OcT", "一个三维八叉树", "网格", "三角剖分")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "输入的点", GH_ParamAccess.list)
        pManager.AddBooleanParameter("正方形", "S", "正方形叶子", GH_ParamAccess.item, False)
        ' This value goes unchanged into the third argument of CreateTree, and it defaults to 5
        ' when nothing is connected.
        pManager.AddIntegerParameter("群组", "G", "每叶中内容的允许量", GH_ParamAccess.item, 5)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        ' Both outputs use tree access because the leaf visitors add their results to DataTrees
        ' rather than to flat lists.
        pManager.AddBoxParameter("方盒", "B", "八叉树叶子方盒", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "每个方盒中的点", GH_ParamAccess.tree)
    End Sub

    ' ===============================================================
    '  INSTANCE    -    INSTANCE    -    INSTANCE    -    INSTANCE
    ' ===============================================================
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        'Input declarations
        Dim pts As New List(Of GH_Point)
        Dim square_boxes As Boolean
        Dim maxChildren As Integer
        'Input collection
        If Not DA.GetDataList(0, pts) Then Exit Sub
        If Not DA.GetData(1, square_boxes) Then Exit Sub
        If Not DA.GetData(2, maxChildren) Then Exit Sub
        'Input validation
        Dim ptSize As Integer = DA.Util_CountNonNullRefs(pts)
        ' Null entries are not counted, so a list made only of nulls stops here before any node
        ' mapping is tried.
        If ptSize < 1 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于四叉树的点不足。你至少需要1个。")
            Exit Sub
        End If
        'Node processing
        Dim x_form As Transform = Transform.Unset
        Dim ix_form As Transform = Transform.Unset
        Dim Nodes As Node3List = Nothing
        ' On failure MapPointsToPlane returns False, and the reason shown to the user is read from
        ' TwoDUtil.LastError.
        If Not TwoDUtil.MapPointsToPlane(pts, Plane.WorldXY, x_form, ix_form, Nodes) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
            Exit Sub
        End If
        ' The square flag and the per-leaf count come straight from inputs S and G, while the
        ' first argument is always 0.0.
        Dim tree As Node3Tree = Nodes.CreateTree(0.0, square_boxes, maxChildren)
        'Output construction
        If TypeOf tree Is Node3Tree Then
            Dim oc_trees As New DataTree(Of GH_Box)
            Dim Reader1 As New LeafAction_Box(oc_trees)
            ' Each visitor only appends to the DataTree handed to its constructor, so the box
            ' traversal must finish before oc_trees is assigned to output 0.
            tree.PerformAction(Reader1, False)
            DA.SetDataTree(0, oc_trees)
            Dim point As New DataTree(Of GH_Point)
            Dim Reader2 As New LeafAction_Points(Nodes, point)
            tree.PerformAction(Reader2, False)
            DA.SetDataTree(1, point)
        End If
    End Sub

    'OUTPUT ACTIONS   -   OUTPUT ACTIONS   -   OUTPUT ACTIONS
    ' ===============================================================
    '  OUTPUT ACTIONS FOR SIMPLE BOX LEAVES
    ' ===============================================================
    Public Class LeafAction_Box
        Implements Node3Leaf.ILeafAction

        ''' <summary>
        ''' This is the caller's DataTree, not a copy, so every box added by LeafAction ends up in
        ''' SolveInstance's output 0.
        ''' </summary>
        Private boxes As DataTree(Of GH_Box)
        Public Sub New(box_list As DataTree(Of GH_Box))
            boxes = box_list
        End Sub

        ''' <summary>
        ''' The leaf bounds become a world-aligned box centred on the leaf midpoint with symmetric
        ''' half-extents. For example, x_min 2 and x_max 6 give x_mid 4 and x_half 2, so the box
        ''' spans -2..2 about 4. Returning Continue lets the traversal go on to every remaining
        ''' leaf.
        ''' </summary>
        Public Function LeafAction(ByVal Leaf As Geometry.Node3Leaf) As Geometry.Node3Leaf.VorLeafRecursionResult Implements Geometry.Node3Leaf.ILeafAction.LeafAction
            Dim pln As Plane = New Plane(New Point3d(Leaf.x_mid, Leaf.y_mid, Leaf.z_mid), Vector3d.XAxis, Vector3d.YAxis)
            Dim x_half As Double = 0.5 * (Leaf.x_max - Leaf.x_min)
            Dim y_half As Double = 0.5 * (Leaf.y_max - Leaf.y_min)
            Dim z_half As Double = 0.5 * (Leaf.z_max - Leaf.z_min)
            Dim bx As Box = New Box(pln, New Interval(-x_half, x_half), New Interval(-y_half, y_half), New Interval(-z_half, z_half))
            boxes.Add(New GH_Box(bx))
            Return Geometry.Node3Leaf.VorLeafRecursionResult.RecursionControl_Continue
        End Function
    End Class

    ' ===============================================================
    '  OUTPUT ACTIONS FOR SIMPLE POINT LEAVES
    ' ===============================================================
    Public Class LeafAction_Points
        Implements Node3Leaf.ILeafAction

        Private points As DataTree(Of GH_Point)
        Private nodes As Node3List
        ''' <summary>
        ''' The path starts at -1 so that the first occupied leaf increments it to branch {0}.
        ''' </summary>
        Private m_path As GH_Path = New GH_Path(-1)
        Public Sub New(nodelist As Node3List, point_list As DataTree(Of GH_Point))
            nodes = nodelist
            points = point_list
        End Sub

        Public Function LeafAction(ByVal Leaf As Geometry.Node3Leaf) As Geometry.Node3Leaf.VorLeafRecursionResult Implements Geometry.Node3Leaf.ILeafAction.LeafAction
            ' Leaves with no nodes are skipped without advancing m_path, so branch numbers count
            ' only occupied leaves. Three occupied leaves give {0}, {1} and {2}, whatever empty
            ' leaves lie between them.
            If Leaf.Nodes IsNot Nothing Then
                m_path = New GH_Path(m_path.Dimension(0) + 1)
                For Each int_id As Integer In Leaf.Nodes
                    ' Leaf.Nodes holds indices into the Node3List built in SolveInstance, and each
                    ' index is resolved back to coordinates here.
                    Dim node As Geometry.Node3 = nodes.Node(int_id)
                    Dim pt As GH_Point = New GH_Point(New Point3d(node.x, node.y, node.z))
                    points.Add(pt, m_path)
                Next
            End If
            Return Node3Leaf.VorLeafRecursionResult.RecursionControl_Continue
        End Function
    End Class

    ' ===============================================================
    '  MISC    -    MISC    -    MISC    -    MISC    -    MISC
    ' ===============================================================
#Region "Misc"

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
     Get
        ' The component sits in the tertiary panel section and carries the obscure flag as well.
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
     End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Grasshopper uses this fixed identity to store and reload the component in saved
            ' definitions, so changing it breaks existing files.
            Return New Guid("{A59A68AD-FDD6-41dd-88F0-D7A6FB8D2E16}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.OcTree_24x24
        End Get
    End Property
#End Region

End Class
