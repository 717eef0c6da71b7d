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
End Class
