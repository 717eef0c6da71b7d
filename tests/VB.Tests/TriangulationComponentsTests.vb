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
End Class
