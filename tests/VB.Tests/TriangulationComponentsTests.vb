Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Public Class TriangulationComponentsTests
    Const Ns As String = "TriangulationComponents."
    Const SquareAndCentre As String = "0,0,0 | 1,0,0 | 1,1,0 | 0,1,0 | 0.5,0.5,0"

    Private Shared Function Place(cls As String, id As String, ParamArray lines As String()) As HostRun
        Return New HostRun().Do({$"place {id} {Ns}{cls}"}.Concat(lines).ToArray())
    End Function

    ' The corners of each output curve, as "x,y" text, for the cells that the Voronoi components give.
    Private Shared Function Corners(run As HostRun, id As String, output As Integer) As List(Of String())
        Return run(id).Params.Output(output).VolatileData.AllData(False).Select(
            Function(g) CType(g, GH_Curve).Value).Select(
            Function(c) Enumerable.Range(0, CType(c, PolylineCurve).PointCount).Select(
                Function(i) $"{CType(c, PolylineCurve).Point(i).X:0.###},{CType(c, PolylineCurve).Point(i).Y:0.###}").ToArray()).ToList()
    End Function

    <Fact>
    Public Sub ConnectivityLinksEachPointToItsDelaunayNeighbours()
        Dim run = Place("Component_Connectivity", "c", "set c.P " & SquareAndCentre)
        Assert.Equal(8, run.Out("c", 1).Length)
        ' The centre is linked to all four corners, each corner to its two sides and the centre.
        Dim tree = run("c").Params.Output(0).VolatileData
        Assert.Equal({0, 1, 2, 3}, tree.get_Branch(New Data.GH_Path(0, 4)).Cast(Of GH_Integer).Select(Function(g) g.Value).OrderBy(Function(i) i).ToArray())
        Assert.Equal({1, 3, 4}, tree.get_Branch(New Data.GH_Path(0, 0)).Cast(Of GH_Integer).Select(Function(g) g.Value).OrderBy(Function(i) i).ToArray())

        run.Do("set c.P 0,0,0 | 1,0,0")
        Assert.Contains("用于三角剖分的点不够。你至少需要3个。", run.Messages("c", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub ConvexHullGoesThroughTheCornersOnly()
        Dim run = Place("Component_ConvexHull", "h", "set h.P " & SquareAndCentre)
        Assert.Equal({"0", "1", "2", "3"}, run.Out("h", 2))
        Dim hull = CType(CType(run("h").Params.Output(1).VolatileData.AllData(True).Single(), GH_Curve).Value, PolylineCurve)
        Assert.Equal(5, hull.PointCount)
        Assert.Equal(hull.Point(0), hull.Point(4))

        run.Do("set h.P 2,2,0")
        Assert.Contains("生成凸图的点不够。你至少需要两个。", run.Messages("h", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub OcTreeSplitsUntilEachLeafHoldsTheGroupSize()
        Dim run = Place("Component_OcTree", "o", "set o.P 0,0,0 | 1,0,0 | 1,1,1 | 0,1,0 | 4,4,4", "set o.G 2")
        ' The root box 0..4 splits into eight; the octant with four points splits again.
        Assert.Equal(15, run.Out("o", 0).Length)
        Dim leaves = run("o").Params.Output(1).VolatileData
        Assert.Equal(5, leaves.PathCount)
        Assert.Equal({"{4, 4, 4}"}, leaves.get_Branch(New Data.GH_Path(4)).Cast(Of Object).Select(Function(o) o.ToString()).ToArray())

        run.Do("set o.G 5")
        Assert.Single(run.Out("o", 0))
    End Sub

    <Fact>
    Public Sub Proximity2DLinksEachPointToItsNearestNeighbour()
        Dim run = Place("Component_Proximity2D", "q", "set q.P 0,0,0 | 1,0,0 | 3,0,0", "set q.G 1")
        Assert.Equal({"1", "0", "1"}, run.Out("q", 1))
        ' R+ leaves the far point without neighbours; R- skips the nearest.
        run.Do("set q.R+ 1.5")
        Assert.Equal({"1", "0"}, run.Out("q", 1))
        run.Do("set q.R+ 10", "set q.R- 1.5")
        Assert.Equal({"2", "2", "1"}, run.Out("q", 1))
    End Sub

    <Fact>
    Public Sub Proximity3DSearchesInSpace()
        Dim run = Place("Component_Proximity3D", "p", "set p.P 0,0,0 | 1,0,0 | 3,0,0 | 0,0,1.5", "set p.G 2")
        Assert.Equal({"1", "3", "0", "3", "1", "0", "0", "1"}, run.Out("p", 1))
        run.Do("set p.R+ 1.2")
        Assert.Equal({"1", "0"}, run.Out("p", 1))
    End Sub

    <Fact>
    Public Sub RecursiveVoronoiSplitsEachCellByTheNextGeneration()
        Dim run = Place("Component_RecursivePlanarVoronoi", "r", "set r.G1 -5,0,0 | 5,0,0", "set r.G2 -5,5,0 | -5,-5,0 | 5,5,0")
        ' Generation 1 halves the default square -10..10 at x = 0; generation 2 halves the left half at y = 0.
        Dim d1 = Corners(run, "r", 0)
        Assert.Equal(2, d1.Count)
        Assert.Contains("0,10", d1(0))
        Assert.Equal(3, Corners(run, "r", 1).Count)
        ' An inserted generation gets its own output.
        run.Do("insert r input", "set r.G3 1,1,0")
        Assert.Equal({"D1", "D2", "D3"}, run("r").Params.Output.Select(Function(p) p.NickName).ToArray())
        Assert.Single(run.Out("r", 2))
    End Sub

    <Fact>
    Public Sub ObsoleteRecursiveVoronoiUsesABoxAroundTheFirstGeneration()
        Dim run = Place("Component_RecursivePlanarVoronoi_OBSOLETE", "s", "set s.G1 -5,0,0 | 5,0,0", "set s.G2 -5,5,0 | 5,1,0")
        Assert.Equal(2, run.Out("s", 0).Length)
        ' (-5,5) lies outside the box -7..7 x -2..2, so only one point forms the second generation.
        Assert.Single(run.Out("s", 1))
    End Sub
    <Fact>
    Public Sub DelaunayMeshesTheSquareAroundItsCentre()
        Dim run = Place("Component_Delaunay", "d", "set d.P " & SquareAndCentre)
        Dim mesh = CType(run("d").Params.Output(0).VolatileData.AllData(True).Single(), GH_Mesh).Value
        Assert.Equal(4, mesh.Faces.Count)
        Assert.Equal(5, mesh.Vertices.Count)
        ' Every face uses the centre, and every face normal points up the plane's Z.
        Assert.All(Enumerable.Range(0, 4), Sub(i) Assert.Contains(4, {mesh.Faces(i).A, mesh.Faces(i).B, mesh.Faces(i).C}))
        Assert.Equal(1.0, mesh.Normals(4).Z, 6)

        run.Do("set d.P 0,0,0 | 1,0,0")
        Assert.Contains("用于三角剖分的点不够。你至少需要3个。", run.Messages("d", GH_RuntimeMessageLevel.Error))
        ' Points in a row give no triangles.
        run.Do("set d.P 0,0,0 | 1,0,0 | 2,0,0")
        Assert.Contains("三角剖分导致一个空网格的产生", run.Messages("d", GH_RuntimeMessageLevel.Warning))
    End Sub

    <Fact>
    Public Sub SmoothMeshPullsVerticesTowardsTheirNeighbours()
        Dim run = Place("Component_Delaunay", "d", "set d.P 0,0,0 | 1,0,0 | 1,1,0 | 0,1,0 | 0.5,0.5,1",
                        "place m " & Ns & "Component_SmoothMesh", "wire d.M m.M")
        Dim Smoothed = Function() CType(run("m").Params.Output(0).VolatileData.AllData(True).Single(), GH_Mesh).Value.Vertices
        ' Naked corners stay; the peak moves half way to the average of the corners.
        Assert.Equal(0.5, Smoothed()(4).Z, 5)
        Assert.Equal(0.0, Smoothed()(0).X, 5)
        ' With naked vertices free, a corner moves half way to its neighbours' average.
        ' (The component edits the mesh it gets, so each case feeds a new one.)
        run.Do("set m.N false", "set d.P 0,0,0 | 1,0,0 | 1,1,0 | 0,1,0 | 0.5,0.5,2")
        Assert.Equal(0.25, Smoothed()(0).X, 5)
        ' A displacement limit caps the move; a bad iteration count or limit is reported and replaced.
        run.Do("set m.L 0.1", "set d.P 0,0,0 | 1,0,0 | 1,1,0 | 0,1,0 | 0.5,0.5,3")
        Assert.Equal(2.9, Smoothed()(4).Z, 5)
        run.Do("set m.I 0", "set m.L -1")
        Assert.Contains("迭代数必须至少为1", run.Messages("m", GH_RuntimeMessageLevel.Warning))
        Assert.Contains("限制必须为省略或大于零", run.Messages("m", GH_RuntimeMessageLevel.Warning))
    End Sub
    <Fact>
    Public Sub PlanarVoronoiSplitsTwoPointsHalfWay()
        Dim run = Place("Component_PlanarVoronoi", "v", "set v.P 0,0,0 | 2,0,0", "set v.Pl 0,0,0")
        Dim cells = Corners(run, "v", 0)
        Assert.Equal(2, cells.Count)
        Assert.Equal({"-2,-2", "1,-2", "1,2", "-2,2", "-2,-2"}, cells(0))
        Assert.Equal({"1,-2", "4,-2", "4,2", "1,2", "1,-2"}, cells(1))
        ' The brute-force toggle shows on the component and survives a copy.
        run.Do("menu v 暴力(B)", "copy w v")
        Assert.Equal("暴力(&B)", run("w").Message)
        Assert.Equal(cells(1), Corners(run, "v", 0)(1))
        ' A radius rounds the corners into arcs.
        run.Do("set v.R 0.5")
        Assert.IsType(Of PolyCurve)(CType(run("v").Params.Output(0).VolatileData.AllData(True).First(), GH_Curve).Value)
        ' Coincident points can't be mapped to a plane of their own.
        run.Do("place u " & Ns & "Component_PlanarVoronoi", "set u.P 1,1,1 | 1,1,1")
        Assert.Contains("无法为这些点拟合平面。", run.Messages("u", GH_RuntimeMessageLevel.Warning))
    End Sub

    <Fact>
    Public Sub ObsoletePlanarVoronoiSplitsInsideTheBoxAroundThePoints()
        Dim run = Place("Component_PlanarVoronoi_OBSOLETE", "o", "set o.P 0,0,0 | 2,0,0")
        Assert.Equal({"1,-2", "4,-2", "4,2", "1,2", "1,-2"}, Corners(run, "o", 0)(1))
        ' A box that the plane does not cut leaves the box around the points as the boundary.
        run.Do("set o.B 0,0,5,4,4,6")
        Assert.Equal({"1,-2", "4,-2", "4,2", "1,2", "1,-2"}, Corners(run, "o", 0)(1))
        run.Do("set o.R 0")
        Assert.Contains("半径太小。", run.Messages("o", GH_RuntimeMessageLevel.Warning))
    End Sub

    <Fact>
    Public Sub QuadTreeLeavesHoldTheirPoints()
        Dim run = Place("Component_QuadTree", "q", "set q.P 0,0,0 | 1,0,0 | 3,3,0 | 0.5,0.2,0", "set q.G 2")
        ' The square 0..3 splits once, its lower-left quarter once more.
        Assert.Equal(7, run.Out("q", 0).Length)
        Assert.Equal({"{0, 0, 0}", "{0.5, 0.2, 0}", "{1, 0, 0}", "{3, 3, 0}"}, run.Out("q", 1))
        Dim leaf = CType(CType(run("q").Params.Output(0).VolatileData.AllData(True).First(), GH_Curve).Value, PolylineCurve)
        Assert.Equal(New Point3d(0.75, 0.75, 0), leaf.Point(2))
    End Sub

    Private Shared Function Geo(Of T)(run As HostRun, id As String, output As Integer, Optional index As Integer = 0) As T
        Return CType(run(id).Params.Output(output).VolatileData.AllData(True).ElementAt(index), Object)
    End Function

    <Fact>
    Public Sub VolumeVoronoiGivesClosedCellsAndFlagsThoseOnTheBox()
        Dim run = Place("Component_VolumeVoronoi", "v", "set v.P 0,0,0 | 2,0,0 | -2,0,0 | 0,2,0 | 0,-2,0 | 0,0,2 | 0,0,-2")
        Assert.All(run.Out("v", 0), Sub(s) Assert.Equal("Closed Brep (F:6 E:12)", s))
        ' The middle cell is the cube -1..1, inside the box -2..2 around the points; the others touch the box.
        Assert.Equal({"False", "True", "True", "True", "True", "True", "True"}, run.Out("v", 1))
        Dim box = Geo(Of GH_Brep)(run, "v", 0).Boundingbox
        Assert.Equal(New Point3d(-1, -1, -1), box.Min)
        Assert.Equal(New Point3d(1, 1, 1), box.Max)
        run.Do("set v.P 0,0,0 | 0,0,0 | 2,2,2")
        Assert.Contains("两个重合点被忽略", run.Messages("v", GH_RuntimeMessageLevel.Warning))
    End Sub

    <Fact>
    Public Sub VoronoiCellIsTheBoxCornerNearestTheSeed()
        Dim run = Place("Component_VoronoiCell", "c", "set c.P 0,0,0", "set c.N 2,0,0 | 0,2,0 | 0,0,2")
        Dim cell = Geo(Of GH_Brep)(run, "c", 0).Value
        Assert.True(cell.IsSolid)
        Assert.Equal(6, cell.Faces.Count)
        Assert.Equal(New Point3d(1, 1, 1), cell.GetBoundingBox(True).Max)
        ' With no box, the default box holds the seed too, also when it lies outside its neighbours' box:
        ' the box 0..2 cut by four bisectors keeps three of its sides.
        run.Do("set c.N 2,0,0 | 2,2,0 | 2,0,2 | 2,2,2")
        Assert.Equal({"Closed Brep (F:7 E:14)"}, run.Out("c", 0))
        run.Do("set c.N 0,0,0")
        Assert.Contains("在索引0处找到重合点。", run.Messages("c", GH_RuntimeMessageLevel.Warning))
        Assert.Contains("必须至少提供一个有效的相邻", run.Messages("c", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub FitSphereFindsTheUnitSphere()
        Dim run = Place("Component_FitSphere", "f", "set f.P 1,0,0 | -1,0,0 | 0,1,0 | 0,0,1 | 0,0,-1")
        Assert.Equal({"{0, 0, 0}"}, run.Out("f", 0))
        Assert.Equal({"1"}, run.Out("f", 1))
        Assert.Equal(1.0, Geo(Of GH_Surface)(run, "f", 2).Value.Faces(0).PointAt(0.3, 0.2).DistanceTo(Point3d.Origin), 9)
        run.Do("set f.P 1,0,0 | 0,1,0")
        Assert.Contains("用于拟合球体的点不足，你最少需要3个。", run.Messages("f", GH_RuntimeMessageLevel.Error))
        run.Do("set f.P 1,0,0 | 2,0,0 | 3,0,0")
        Assert.Contains("球体无法被拟合", run.Messages("f", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub FacetDomeCutsTangentPlanesByTheirNeighbours()
        Dim run = Place("Component_FacetDome", "d", "set d.P 0,0,1 | 1,0,0 | -1,0,0 | 0,1,0 | 0,-1,0")
        ' The top facet is the square on z = 1 that the four side planes x, y = -1, 1 leave.
        Dim top = Geo(Of GH_Curve)(run, "d", 0).Value
        Assert.Equal(8.0, top.GetLength(), 6)
        Assert.Equal(New Point3d(1, 1, 1), top.GetBoundingBox(True).Max)
        ' A radius rounds the facets.
        run.Do("set d.R 0.2")
        Assert.IsType(Of PolyCurve)(Geo(Of GH_Curve)(run, "d", 0).Value)
        ' A box below the top tangent plane leaves that facet out and keeps the others.
        run.Do("set d.B -2,-2,-2,2,2,0.5")
        Assert.Null(run.Out("d", 0)(0))
        Assert.Equal(4, run.Out("d", 0).Count(Function(c) c IsNot Nothing))
        run.Do("set d.P 0,0,1 | 1,0,0 | -1,0,0")
        Assert.Contains("用于图案的点不足。你至少需要四个。", run.Messages("d", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub ProjectPointHitsTheNearestSurfaceOrMesh()
        Dim run = Place("Component_Delaunay", "d", "set d.P " & SquareAndCentre,
                        "place f " & Ns & "Component_FitSphere", "set f.P 1,0,5 | -1,0,5 | 0,1,5 | 0,0,6 | 0,0,4",
                        "place p " & Ns & "Component_ProjectPoint", "set p.P 0.25,0.5,10", "wire f.S p.G", "wire d.M p.G")
        ' Straight down onto the unit sphere around 0,0,5 first.
        Assert.Equal({"0"}, run.Out("p", 1))
        Assert.Equal(5 + Math.Sqrt(0.6875), Geo(Of GH_Point)(run, "p", 0).Value.Z, 6)
        ' From below the sphere, the mesh is hit.
        run.Do("set p.P 0.25,0.5,3")
        Assert.Equal({"{0.25, 0.5, 0}"}, run.Out("p", 0))
        Assert.Equal({"1"}, run.Out("p", 1))
        run.Do("wire f.C p.G")
        Assert.Contains("类型为Point的几何体不被支持", run.Messages("p", GH_RuntimeMessageLevel.Warning))
        run.Do("set p.D 0,0,0")
        Assert.Contains("投影方向向量不能为零长度", run.Messages("p", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub IsovistStopsEachRayAtTheFirstObstacle()
        Dim run = Place("Component_Isovist", "i", "set i.P 0,0,0", "set i.N 4", "set i.R 10",
                        "set i.O 3,-1,0,3,1,0 | {5,-5,0} {5,5,0} {-5,5,0} {-5,-5,0} {5,-5,0}")
        Assert.Equal({"3", "5", "5", "5"}, run.Out("i", 1))
        Assert.Equal({"0", "1", "1", "1"}, run.Out("i", 2))
        run.Do("set i.N 0")
        Assert.Contains("样本数必须大于0", run.Messages("i", GH_RuntimeMessageLevel.Error))
        run.Do("set i.N 4", "set i.R 0")
        Assert.Contains("样本半径必须大于0", run.Messages("i", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub IsovistRayHitsBreps()
        Dim run = Place("Component_VolumeVoronoi", "v", "set v.P 0,0,0 | 2,0,0 | 0,2,0 | 0,0,2",
                        "place r " & Ns & "Component_IsovistRay", "set r.S 1,1,5,1,1,-5", "wire v.C r.O")
        ' Down through the box 0..2: the cell of 0,0,2 is met first, on the box top.
        Assert.Equal({"{1, 1, 2}"}, run.Out("r", 0))
        Assert.Equal({"3"}, run.Out("r", 1))
        Assert.Equal({"3"}, run.Out("r", 2))
        run.Do("set r.R 2")
        Assert.Equal({"-1"}, run.Out("r", 2))
        run.Do("place p " & Ns & "Component_FitSphere", "set p.P 1,0,0 | -1,0,0 | 0,1,0 | 0,0,1 | 0,0,-1", "wire p.C r.O")
        Assert.Contains("索引为4处的障碍属于未知类型。", run.Messages("r", GH_RuntimeMessageLevel.Error))
    End Sub

    <Fact>
    Public Sub ObsoleteIsovistsFlagHitsOnCurves()
        Dim run = Place("Component_Isovist_OBSOLETE", "i", "set i.P 0,0,0", "set i.N 2", "set i.R 10", "set i.O 3,-1,0,3,1,0",
                        "place r " & Ns & "Component_IsovistRay_OBSOLETE", "set r.S 0,0,0,1,0,0", "set r.R 2", "set r.O 3,-1,0,3,1,0")
        Assert.Equal({"3", "10"}, run.Out("i", 1))
        Assert.Equal({"True", "False"}, run.Out("i", 2))
        Assert.Equal({"False"}, run.Out("r", 2))
        run.Do("set r.R 10")
        Assert.Equal({"3"}, run.Out("r", 1))
        Assert.Equal({"True"}, run.Out("r", 2))
        run.Do("set r.R 0")
        Assert.Contains("样本半径必须大于0", run.Messages("r", GH_RuntimeMessageLevel.Error))
    End Sub
End Class
