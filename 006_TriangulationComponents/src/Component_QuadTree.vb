' Builds a two-dimensional quadtree over points mapped into a base plane, and outputs each leaf as
' a closed rectangular outline plus the points held by each occupied leaf. SolveInstance validates
' the inputs and maps the points to a Node2List with TwoDUtil.MapPointsToPlane. It builds a
' Node2Tree, then runs two leaf visitors over it in turn. Both visitors compute geometry in the
' tree's planar x/y coordinates at z = 0. Each one carries a change-of-basis transform built from
' the same input plane, so outlines and points are transformed together.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry
Imports System
Imports System.Drawing
Public Class Component_QuadTree
    Inherits GH_Component

    ' ===============================================================
    '  CONSTRUCTOR    -    CONSTRUCTOR    -    CONSTRUCTOR
    ' ===============================================================
    Public Sub New()
        MyBase.New("四叉树", "QT", "一个二维四叉树结构", "网格", "三角剖分")
    End Sub

    ' ===============================================================
    '  IOPARAMS    -    IOPARAMS    -    IOPARAMS    -    IOPARAMS
    ' ===============================================================


#Region "IO Params"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "输入的点", GH_ParamAccess.list)
        ' The default is world XY, and the same plane value is passed to the mapping step and to
        ' both leaf visitors.
        pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若忽略，则使用最拟合平面。", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        pManager.AddBooleanParameter("正方形", "S", "正方形叶子", GH_ParamAccess.item, False)
        pManager.AddIntegerParameter("群组", "G", "每叶中内容的允许量", GH_ParamAccess.item, 5)
        ' Only the plane may be empty; the points, the square flag and the group count are
        ' required.
        pManager(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("四分", "Q", "四叉树的叶子", GH_ParamAccess.tree)
        pManager.AddPointParameter("点", "P", "每个四分中的点", GH_ParamAccess.tree)
    End Sub

#End Region

    ' ===============================================================
    '  INSTANCE    -    INSTANCE    -    INSTANCE    -    INSTANCE
    ' ===============================================================
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        'Input declarations
        Dim pts As New List(Of GH_Point)
        Dim pln As Plane = Plane.Unset
        Dim square_boxes As Boolean
        Dim maxChildren As Integer
        'Input collection
        If Not DA.GetDataList(0, pts) Then Exit Sub
        ' The return value is ignored, so if no plane arrives pln keeps Plane.Unset and is passed
        ' on as is.
        DA.GetData(1, pln)
        If Not DA.GetData(2, square_boxes) Then Exit Sub
        If Not DA.GetData(3, maxChildren) Then Exit Sub
        'Input validation
        Dim ptSize As Integer = DA.Util_CountNonNullRefs(pts)
        ' The null check uses non-null references, so a list containing only nulls is reported as
        ' having too few points.
        If ptSize < 1 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于四叉树的点不足。你至少需要1个。")
            Exit Sub
        End If
        'Node processing
        Dim x_form As Transform = Transform.Unset
        Dim ix_form As Transform = Transform.Unset
        Dim Nodes As Node2List = Nothing
        ' On failure the error text is taken from TwoDUtil.LastError.
        If Not TwoDUtil.MapPointsToPlane(pts, pln, x_form, ix_form, Nodes) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
            Exit Sub
        End If
        ' The square flag and the per-leaf count go straight from inputs S and G into the tree
        ' construction.
        Dim tree As Node2Tree = Nodes.CreateTree(0.0, square_boxes, maxChildren)
        'Output construction
        If TypeOf tree Is Node2Tree Then
            Dim sq_trees As New DataTree(Of GH_Curve)
            ' Each reader receives pln so it can build the same change-of-basis transform used for
            ' its output geometry.
            Dim Reader1 As New LeafAction_Outline(sq_trees, pln)
            tree.PerformAction(Reader1, False)
            DA.SetDataTree(0, sq_trees)
            Dim point As New DataTree(Of GH_Point)
            Dim Reader2 As New LeafAction_Points(Nodes, point, pln)
            tree.PerformAction(Reader2, False)
            DA.SetDataTree(1, point)
        End If
    End Sub

    'OUTPUT ACTIONS   -   OUTPUT ACTIONS   -   OUTPUT ACTIONS
    ' ===============================================================
    '  OUTPUT ACTIONS FOR SIMPLE SQUARE LEAVES
    ' ===============================================================
    Public Class LeafAction_Outline
        Implements Node2Leaf.ILeafAction

        Private boxes As DataTree(Of GH_Curve)
        ''' <summary>
        ''' The transform is computed once in the constructor and reused for every leaf.
        ''' </summary>
        Private x_form As Transform
        Public Sub New(box_list As DataTree(Of GH_Curve), plane As Plane)
            boxes = box_list
            ' ChangeBasis between the input plane and world XY relates the tree's planar
            ' coordinates to the input plane's space.
            x_form = Rhino.Geometry.Transform.ChangeBasis(plane, Rhino.Geometry.Plane.WorldXY)
        End Sub
        ''' <summary>
        ''' Each leaf becomes a closed rectangle traced counter-clockwise from its minimum corner
        ''' and closed by repeating that corner. For example, x 0..2 and y 0..1 give the vertices
        ''' (0,0), (2,0), (2,1), (0,1) and (0,0). The rectangle is then transformed and added to the
        ''' shared curve tree.
        ''' </summary>
        Public Function LeafAction(ByVal Leaf As Geometry.Node2Leaf) As Geometry.Node2Leaf.VorLeafRecursionResult Implements Geometry.Node2Leaf.ILeafAction.LeafAction

            Dim list As Polyline = New Polyline
            list.Add(Leaf.x_min, Leaf.y_min, 0.0)
            list.Add(Leaf.x_max, Leaf.y_min, 0.0)
            list.Add(Leaf.x_max, Leaf.y_max, 0.0)
            list.Add(Leaf.x_min, Leaf.y_max, 0.0)
            list.Add(Leaf.x_min, Leaf.y_min, 0.0)
            Dim cv As PolylineCurve = New Rhino.Geometry.PolylineCurve(list)
            cv.Transform(x_form)
            Dim ghc As GH_Curve = New GH_Curve(cv)
            ' No path is passed, so the DataTree decides where each outline goes.
            boxes.Add(ghc)

            Return Node2Leaf.VorLeafRecursionResult.RecursionControl_Continue
        End Function
    End Class

    ' ===============================================================
    '  OUTPUT ACTIONS FOR SIMPLE POINT LEAVES
    ' ===============================================================
    Public Class LeafAction_Points
        Implements Node2Leaf.ILeafAction

        Private points As DataTree(Of GH_Point)
        Private nodes As Node2List
        ''' <summary>
        ''' The path starts at -1 so that the first leaf holding nodes becomes branch {0}.
        ''' </summary>
        Private m_path As GH_Path = New GH_Path(-1)
        Private x_form As Transform
        Public Sub New(nodelist As Node2List, point_list As DataTree(Of GH_Point), plane As Plane)
            nodes = nodelist
            points = point_list
            ' This is the same change of basis as in LeafAction_Outline, so the points line up
            ' with the outlines.
            x_form = Rhino.Geometry.Transform.ChangeBasis(plane, Rhino.Geometry.Plane.WorldXY)
        End Sub
        Public Function LeafAction(ByVal Leaf As Geometry.Node2Leaf) As Geometry.Node2Leaf.VorLeafRecursionResult Implements Geometry.Node2Leaf.ILeafAction.LeafAction
            If Leaf.Nodes IsNot Nothing Then
                ' Only leaves with nodes advance the branch counter, so two occupied leaves
                ' separated by empty ones still become {0} and {1}.
                m_path = New GH_Path(m_path.Dimension(0) + 1)
                For Each int_id As Integer In Leaf.Nodes
                    Dim node As Geometry.Node2 = nodes.Node(int_id)
                    ' The node keeps only planar x and y, so z is set to 0 before transforming
                    ' back.
                    Dim pt As Point3d = New Point3d(node.x, node.y, 0.0)
                    pt.Transform(x_form)
                    points.Add(New GH_Point(pt), m_path)
                Next
            End If
            Return Node2Leaf.VorLeafRecursionResult.RecursionControl_Continue
        End Function
    End Class

    ' ===============================================================
    '  MISC    -    MISC    -    MISC    -    MISC    -    MISC
    ' ===============================================================
#Region "Misc"

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
     Get
        ' The component is placed in the tertiary section and marked obscure.
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
     End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
     Get
        ' Saved definitions find the component by this identifier, so it must stay fixed.
        Return New Guid("{8102032B-9699-4949-AB12-3017A31D1062}")
     End Get
  End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.QuadTree_24x24
        End Get
    End Property
#End Region

End Class
