' Builds a Delaunay triangle mesh from a list of points. TwoDUtil.MapPointsToPlane maps the points
' onto the reference plane, and the Grasshopper Delaunay solver triangulates the resulting 2D
' nodes. The returned faces are then indexed back onto the original 3D points. A failure at any
' stage becomes a runtime message and ends the solve without output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Rhino.Geometry

Public Class Component_Delaunay
    Inherits GH_Component
    Sub New()
        MyBase.New("Delaunay网格", "Del", "Delaunay三角剖分", "网格", "三角剖分")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Delaunay_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' Identifies this component in saved definitions, so changing it detaches the
            ' component from existing documents.
            Return New Guid("{1EB4F6FF-3547-4184-BEAD-1B01E7CFD668}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "用于三角剖分的点", GH_ParamAccess.list)
        pManager.AddPlaneParameter("平面", "Pl", "(可选)基准面。若未提供，则使用最拟合平面。", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        ' Marked optional so the component still solves when no plane is wired in, falling back to
        ' the WorldXY default.
        pManager(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMeshParameter("网格", "M", "网格", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim pointList As New List(Of Grasshopper.Kernel.Types.GH_Point)
        Dim refPlane As Rhino.Geometry.Plane = Plane.Unset

        If Not DA.GetDataList(0, pointList) Then Return
        DA.GetData(1, refPlane)

        ' Nulls are stripped before the count check, so five inputs with three nulls leave two
        ' points and trigger the error below.
        If DA.Util_CountNullRefs(pointList) > 0 Then pointList = DA.Util_RemoveNullRefs(pointList)

        If (pointList.Count < 3) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于三角剖分的点不够。你至少需要3个。")
            Return
        End If

        'Map the point to a common plane
        Dim mapToPlane, mapBack As Rhino.Geometry.Transform
        mapToPlane = Rhino.Geometry.Transform.Unset
        mapBack = Rhino.Geometry.Transform.Unset
        Dim nodeList As Node2List = Nothing

        ' Face indices from the solver are later used directly as indices into pointList, so
        ' nodeList must stay aligned with pointList.
        If Not TwoDUtil.MapPointsToPlane(pointList, refPlane, mapToPlane, mapBack, nodeList) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, TwoDUtil.LastError)
            Return
        End If

        'Calculate the triangulation
        Dim faceList As List(Of Grasshopper.Kernel.Geometry.Delaunay.Face) = Grasshopper.Kernel.Geometry.Delaunay.Solver.Solve_Faces(nodeList, 0.1 * GH_Component.DocumentTolerance())

        ' The solver tolerance is a tenth of the document tolerance, for example 0.001 in a 0.01
        ' document. A Nothing result counts as a failure, while an empty face list only raises a
        ' warning.
        If faceList Is Nothing Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "三角剖分无法被解算")
            Return
        End If

        If (faceList.Count = 0) Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "三角剖分导致一个空网格的产生")
            Return
        End If

        Dim outMesh As Mesh = New Mesh()
        For i As Integer = 0 To pointList.Count - 1
            ' Vertices take the original 3D points rather than the planar nodes, so the mesh keeps
            ' the input positions while its connectivity comes from the plane.
            outMesh.Vertices.SetVertex(i, pointList(i).Value)
        Next

        For i As Integer = 0 To faceList.Count - 1
            outMesh.Faces.SetFace(i, faceList(i).A, faceList(i).B, faceList(i).C)
        Next

        ' Normals are computed only after every face exists, because they are derived from the
        ' faces.
        outMesh.Normals.ComputeNormals()

        DA.SetData(0, outMesh)
    End Sub

End Class
