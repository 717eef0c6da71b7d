Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports VectorComponents

''' <summary>The jobs of 007_VectorComponents, run through the host session.</summary>
Public Class VectorComponentsTests
  ''' <summary>
  ''' Error level for the `Messages` lookups below, so the many error assertions stay on one line
  ''' each.
  ''' </summary>
  Private Const Err As GH_RuntimeMessageLevel = GH_RuntimeMessageLevel.Error

  ''' <summary>Places a component by its short class name and sets its inputs ("name=text").</summary>
  Private Shared Function Run(cls As String, ParamArray inputs As String()) As HostRun
    ' Always places the component under the id "c". `Pl`, `Outs` and most assertions read from
    ' "c", so a test that places its own components must use other ids or build its own `HostRun`.
    Dim r = New HostRun().Do("place c " & cls)
    For Each i In inputs
      ' The split stops at the first "=", so "L=52.37, 4.89" becomes the command "set c.L 52.37,
      ' 4.89" and any later "=" stays in the value. An entry with no "=" leaves `kv` one item
      ' long, and `kv(1)` throws.
      Dim kv = i.Split({"="c}, 2)
      r.Do("set c." & kv(0) & " " & kv(1))
    Next
    Return r
  End Function

  ''' <summary>
  ''' Takes the first item of the flattened output and casts it to a plane. An empty output makes
  ''' `First` throw, and a non-plane item makes the cast throw, so a failed solve shows up as an
  ''' exception here rather than as a failed assertion.
  ''' </summary>
  Private Shared Function Pl(r As HostRun, Optional id As String = "c", Optional output As Integer = 0) As Plane
    Return DirectCast(r(id).Params.Output(output).VolatileData.AllData(True).First(), GH_Plane).Value
  End Function

  ''' <summary>
  ''' `EpsilonEquals` compares each component within 1e-6, and the message prints both vectors when
  ''' an axis is off.
  ''' </summary>
  Private Shared Sub Same(expected As Vector3d, actual As Vector3d)
    Assert.True(expected.EpsilonEquals(actual, 0.000001), $"expected {expected}, got {actual}")
  End Sub

  <Fact>
  Public Sub PointsAreBuiltAndTakenApart()
    ' Output 0 of the constructed point is wired by index into input 0 of the deconstructor, which
    ' hands back one coordinate per output.
    Dim r = Run("Component_ConstructPoint", "X=1", "Y=2", "Z=3").Do("place d Component_DeconstructPoint", "wire c.0 d.0")
    Assert.Equal({"{1, 2, 3}"}, r.Out("c", 0))
    Assert.Equal({"1", "2", "3"}, {r.Out("d", 0)(0), r.Out("d", 1)(0), r.Out("d", 2)(0)})
    ' A 3-4-5 right triangle, so the distance is exactly 5.
    Assert.Equal({"5"}, Run("Component_Distance", "A=0,0,0", "B=3,4,0").Out("c", 0))
    ' With origin 2,2,1 and world axes, the point 1,2,3 has local coordinates 1-2, 2-2 and 3-1,
    ' which gives -1, 0 and 2.
    Assert.Equal({"-1", "0", "2"}, Run("Component_PlaneCoordinates", "P=1,2,3", "S=2,2,1").Outs())
  End Sub

  <Fact>
  Public Sub ObsoletePointComponentsUseTheirPlane()
    ' The coordinate X=1 is added to the plane's origin 0,0,5, giving 1,0,5.
    Assert.Equal({"{1, 0, 5}"}, Run("Component_ConstructPoint_OBSOLETE", "X=1", "S=0,0,5").Out("c", 0))
    ' The plane has origin 0 and normal 1,0,0, so the third output is the point's height along
    ' that normal: its X, which is 1.
    Assert.Equal({"1"}, Run("Component_DeconstructPoint_OBSOLETE", "P=1,2,3", "S=0,0,0,1,0,0").Out("c", 2))
  End Sub

  <Fact>
  Public Sub UpgradersPickTheReplacementByThePlane()
    Dim r = Run("Component_ConstructPoint_OBSOLETE", "X=1")
    Dim doc = r.Host.Document
    ' `Upgrade` returns the new component and swaps it into the document: the new object is added
    ' and the old one is removed, as the next assertions check.
    Dim up = New PointComponents.Upgrader_ConstructPoint().Upgrade(r("c"), doc)
    Assert.IsType(Of PointComponents.Component_ConstructPoint)(up)
    Assert.Contains(up, doc.Objects)
    Assert.DoesNotContain(r("c"), doc.Objects)
    r = Run("Component_DeconstructPoint_OBSOLETE", "P=1,2,3", "S=0,0,1")
    Assert.IsType(Of PointComponents.Component_PlaneCoordinates)(New PointComponents.Upgrader_DeconstructPoint().Upgrade(r("c"), r.Host.Document))
  End Sub

  <Fact>
  Public Sub PointsArePulledToTheClosestGeometry()
    ' The XY plane is raised to z = 1, and the second geometry is the point 9,0,0. From 1,2,5 the
    ' plane lies 4 away and the point √93 ≈ 9.64 away, so the plane wins with distance 4.
    Dim r = New HostRun().Do("place xy Component_XYPlane", "set xy.O 0,0,1", "place pt Component_ConstructPoint", "set pt.X 9",
                             "place c Component_PullPoint", "set c.P 1,2,5", "wire xy.P c.G", "wire pt.Pt c.G")
    Assert.Equal({"{1, 2, 1}"}, r.Out("c", 0))
    Assert.Equal({"4"}, r.Out("c", 1))
    ' With C false, the obsolete puller returns a result for each geometry instead of only the
    ' closest, so the point 9,0,0 comes back as itself after the plane hit.
    r.Do("place o Component_PullPoint_OBSOLETE", "set o.P 1,2,5", "wire xy.P o.G", "wire pt.Pt o.G", "set o.C false")
    Assert.Equal({"{1, 2, 1}", "{9, 0, 0}"}, r.Out("o", 0))
  End Sub

  <Fact>
  Public Sub PolarCylindricalOrientedAndBarycentricPoints()
    ' The coordinates U, V and W are measured in a plane whose origin is 10,0,0, so 1,2,3 lands at
    ' 11,2,3.
    Assert.Equal({"{11, 2, 3}"}, Run("Component_PointOriented", "P=10,0,0", "U=1", "V=2", "W=3").Out("c", 0))
    ' The angle is π/2, so the cosine term prints as a tiny exponent value rather than 0. `Round`
    ' turns such text into "0" before comparing.
    Assert.Equal({"{0, 2, 1}"}, Run("Component_PointCylindrical", "A=1.5707963267949", "R=2", "E=1").Out("c", 0).Select(AddressOf Round).ToArray())
    Assert.Equal({"{0, 2, 0}"}, Run("Component_PointPolar", "xy=1.5707963267949", "d=2").Out("c", 0).Select(AddressOf Round).ToArray())
    ' With no weights set, the result is the centroid: (0+3+0)/3 and (0+0+3)/3 give 1,1,0.
    Assert.Equal({"{1, 1, 0}"}, Run("Component_PointBarycentric", "A=0,0,0", "B=3,0,0", "C=0,3,0").Out("c", 0))
    ' The weights 1, -1 and 0 sum to zero, so no weighted point exists and an error is raised.
    Assert.Contains("重心坐标的和不能为零。", Run("Component_PointBarycentric", "A=0,0,0", "B=3,0,0", "C=0,3,0", "U=1", "V=-1", "W=0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub ToPolarMeasuresFromThePlaneOrThePoleAndKeepsTheModeInACopy()
    ' The point sits straight above the origin. Measured from the plane its angle is π/2; after
    ' the menu switch it is measured from the pole and becomes 0.
    Dim r = Run("Component_PointPolarReverse", "P=0,0,2")
    Assert.Equal({"1.570796327"}, r.Out("c", 1))
    r.Do("menu c 极向下角度(P)")
    Assert.Equal("极向下", r("c").Message)
    Assert.Equal({"0"}, r.Out("c", 1))
    ' The copy is taken after the menu switch, so it shows the same mode message. Setting c.P
    ' again re-solves the original.
    r.Do("copy d c", "set c.P 0,0,2")
    Assert.Equal("极向下", r("d").Message)
  End Sub

  <Fact>
  Public Sub ClosestPointsAreFoundInACloud()
    ' From 1,1,0, the cloud points lie √2, √2 and 0.5 away, so index 2 at 1,1.5,0 is closest, at
    ' distance 0.5.
    Dim r = Run("Component_ClosestPoint", "P=1,1,0", "C=0,0,0 | 2,2,0 | 1,1.5,0")
    Assert.Equal({"{1, 1.5, 0}", "2", "0.5"}, {r.Out("c", 0)(0), r.Out("c", 1)(0), r.Out("c", 2)(0)})
    ' Distances from the origin are 3, 1, 2 and about 15.6, so the two nearest are indices 1 and
    ' 2, in order of distance.
    r = Run("Component_ClosestPoints", "P=0,0,0", "C=3,0,0 | 1,0,0 | 2,0,0 | 9,9,9", "N=2")
    Assert.Equal({"1", "2"}, r.Out("c", 1))
    Assert.Contains("总数必须是正整数", r.Do("set c.N 0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub CullDuplicatesByEachModeAndKeepsTheModeInACopy()
    ' The two points 0.0001 apart fall within the tolerance 0.01. The default mode merges them
    ' into their average 0,0,5E-05, and output 2 counts each group's members: 2 and 1.
    Dim r = Run("Component_CullDuplicate", "P=0,0,0 | 0,0,0.0001 | 5,0,0", "T=0.01")
    Assert.Equal({"{0, 0, 5E-05}", "{5, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"2", "1"}, r.Out("c", 2))
    ' In this mode the first point of each group is kept, and output 1 gives the kept indices in
    ' the input list: 0 and 2.
    r.Do("menu c 保留一个(L)")
    Assert.Equal({"{0, 0, 0}", "{5, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"0", "2"}, r.Out("c", 1))
    ' In cull-all mode both duplicates are dropped and only 5,0,0 survives. The copy `d` keeps
    ' that mode when given the same input.
    r.Do("menu c 剔除全部(C)", "copy d c", "set d.P 0,0,0 | 0,0,0.0001 | 5,0,0", "set d.T 0.01")
    Assert.Equal({"{5, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"{5, 0, 0}"}, r.Out("d", 0))
    ' A single point has no duplicates, so it is kept with index 0 and a group count of 1.
    Assert.Equal({"{1, 1, 1}"}, r.Do("set c.P 1,1,1").Out("c", 0))
    Assert.Equal({"0", "1"}, {r.Out("c", 1).Single(), r.Out("c", 2).Single()})
  End Sub

  <Fact>
  Public Sub PopulationsAreSeededSpreadAndChecked()
    ' A second component with the same default seed gives identical points, and only changing S to
    ' 2 changes them. So the population is repeatable for a given seed.
    Dim r = Run("Component_PopulateRectangle", "N=5")
    Dim pts = r.Out("c", 0)
    Assert.Equal(5, pts.Length)
    Assert.Equal(pts, r.Do("place d Component_PopulateRectangle", "set d.N 5").Out("d", 0))
    Assert.NotEqual(pts, r.Do("set d.S 2").Out("d", 0))
    Assert.Contains("总数必须为正值", r.Do("set c.N -1").Messages("c", Err))
    ' All 20 points must land inside 0..10 by 0..10 by 0..2 and stay more than 0.5 from 5,5,1.
    r = Run("Component_PopulateBox", "N=20", "P=5,5,1")
    ' Each printed point is parsed back into a `Point3d` through `Tap`, so the geometric checks
    ' work on numbers instead of text.
    Dim box = r.Out("c", 0).Select(Function(s) New GH_Point().Tap(s)).ToList()
    Assert.Equal(20, box.Count)
    Assert.True(box.All(Function(p) p.X >= 0 AndAlso p.X <= 10 AndAlso p.Y >= 0 AndAlso p.Y <= 10 AndAlso p.Z >= 0 AndAlso p.Z <= 2))
    Assert.True(box.All(Function(p) p.DistanceTo(New Point3d(5, 5, 1)) > 0.5))
  End Sub

  <Fact>
  Public Sub SphericalCloudAndSortedPoints()
    ' Every point of the cloud lies at radius 10 from the origin, checked to within 1e-6. A count
    ' of 1 is rejected.
    Dim r = Run("Component_PopulateSphere_OBSOLETE", "N=4")
    Assert.Equal(4, r.Out("c", 0).Length)
    Assert.True(r.Out("c", 0).All(Function(s) Math.Abs(New GH_Point().Tap(s).DistanceTo(Point3d.Origin) - 10) < 0.000001))
    Assert.Contains("Cloud needs to have at least 2 particles", r.Do("set c.N 1").Messages("c", Err))
    ' The sort puts 1,2,0 first, then 1,5,0, then 3,0,0, so points tied on X are ordered by Y.
    ' Output 1 gives the original indices in sorted order: 2, 1, 0.
    r = Run("Component_SortPoints", "P=3,0,0 | 1,5,0 | 1,2,0")
    Assert.Equal({"2", "1", "0"}, r.Out("c", 1))
    ' The zero divisor leaves a null item in the middle, which the sort skips.
    r = New HostRun().Do("place v Component_VectorDivide", "set v.V 3,0,0 | 1,0,0 | 2,0,0", "set v.F 1 | 0 | 1", "place c Component_SortPoints", "wire v.0 c.P")
    ' Dividing by the factors 1, 0 and 1 leaves 3,0,0, a null and 2,0,0. The indices 2 and 0 still
    ' count the null's slot, so they point into the list as wired.
    Assert.Equal({"{2, 0, 0}", "{3, 0, 0}", "2", "0"}, r.Out("c", 0).Concat(r.Out("c", 1)))
  End Sub

  <Fact>
  Public Sub VectorsFromPointsProductsAndAngles()
    ' With U set, the second output reads 1 rather than the √2 length of the span from 0,0,0 to
    ' 1,1,0.
    Dim r = Run("Component_Vector2Pt", "A=0,0,0", "B=1,1,0", "U=true")
    Assert.Equal({"1"}, r.Out("c", 1))
    r = Run("Component_VectorCrossProduct", "A=1,0,0", "B=0,1,0")
    Assert.Equal({"{0, 0, 1}"}, r.Out("c", 0))
    r = Run("Component_VectorAngle", "A=1,0,0", "B=0,1,0")
    ' From X to Y the angle is π/2 and the reflex angle 3π/2.
    Assert.Equal({"1.570796327", "4.71238898"}, {r.Out("c", 0)(0), r.Out("c", 1)(0)})
    ' A plane whose normal is 0,0,-1 sees the same turn from below, so the measured angle becomes
    ' 3π/2.
    Assert.Equal({"4.71238898"}, r.Do("set c.P 0,0,0,0,0,-1").Out("c", 0))
    ' Against -1,0,0 the angle is π.
    Assert.Equal({"3.141592654"}, r.Do("set c.B -1,0,0").Out("c", 0))
    ' The obsolete component gives π/2 for X against -Y as well.
    Assert.Equal({"1.570796327"}, Run("Component_VectorAngle_OBSOLETE", "A=1,0,0", "B=0,-1,0").Out("c", 0))
    Assert.Contains("Vector is zero-length", Run("Component_VectorAngle_OBSOLETE", "A=0,0,0", "B=0,1,0").Messages("c", Err))
    ' 1·4 + 2·5 + 3·6 = 32.
    Assert.Equal({"32"}, Run("Component_VectorDotProduct", "A=1,2,3", "B=4,5,6").Out("c", 0))
  End Sub

  <Fact>
  Public Sub VectorArithmetic()
    ' The vector 3,4,0 has length 5, which is the second output.
    Assert.Equal({"{3, 4, 0}", "5"}, Run("Component_ConstructVector", "X=3", "Y=4").Outs())
    Assert.Equal({"7", "8", "9"}, Run("Component_DeconstructVector", "V=7,8,9").Outs())
    ' The vector 3,4,0 has length 5 and is rescaled to length 10, which gives 6,8,0.
    Assert.Equal({"{6, 8, 0}"}, Run("Component_VectorAmplitude", "V=3,4,0", "A=10").Out("c", 0))
    Assert.Equal({"{2, 0, 0}"}, Run("Component_UnitVectorX", "F=2").Out("c", 0))
    Assert.Equal({"{0, 3, 0}"}, Run("Component_UnitVectorY", "F=3").Out("c", 0))
    Assert.Equal({"{0, 0, -1}"}, Run("Component_UnitVectorZ", "F=-1").Out("c", 0))
    Assert.Equal({"{1, 2, 3}"}, Run("Component_VectorDivide", "V=2,4,6", "F=2").Out("c", 0))
    Assert.Contains("Cannot divide by zero", Run("Component_VectorDivide", "V=2,4,6", "F=0").Messages("c", Err))
    Assert.Equal({"{3, 6, 9}"}, Run("Component_VectorMultiply", "V=1,2,3", "F=3").Out("c", 0))
    Assert.Equal({"{-1, 2, -3}"}, Run("Component_VectorReverse", "V=1,-2,3").Out("c", 0))
    ' Turning X by π/2 about Z gives Y. The leftover cosine error is printed as a tiny exponent,
    ' which `Round` cleans away.
    Assert.Equal({"{0, 1, 0}"}, Run("Component_VectorRotate", "V=1,0,0", "X=0,0,1", "A=1.5707963267949").Out("c", 0).Select(AddressOf Round).ToArray())
    ' The sum is 1,2,0, of length √5 ≈ 2.236.
    Assert.Equal({"{1, 2, 0}", "2.236067977"}, Run("Component_VectorSum", "A=1,0,0", "B=0,2,0").Outs())
    ' √(9 + 16 + 144) = 13.
    Assert.Equal({"13"}, Run("Component_VectorLength", "V=3,4,12").Out("c", 0))
    Assert.Equal({"{0, 0, 1}"}, Run("Component_UnitVector", "V=0,0,5").Out("c", 0))
    ' The sum of all three vectors is 2,2,0.
    Assert.Equal({"{2, 2, 0}"}, Run("Component_MassVectorAddition_OBSOLETE", "V=1,0,0 | 0,1,0 | 1,1,0").Out("c", 0))
    ' With U set, the sum is 1,1,0 and the second output is its length, √2.
    Assert.Equal({"{1, 1, 0}", "1.414213562"}, Run("Component_MassVectorAddition_OBSOLETE_AS_WELL", "V=1,0,0 | 0,1,0", "U=true").Outs())
  End Sub

  <Fact>
  Public Sub InitCodesGoToTheirInputs()
    Dim r = Run("Component_VectorAmplitude", "V=0,3,4")
    ' The init code "2" becomes the amplitude. The vector 0,3,4 of length 5, scaled to length 2,
    ' gives 0,1.2,1.6 once c.V is set again to re-solve.
    DirectCast(r("c"), IGH_InitCodeAware).SetInitCode("2")
    Assert.Equal({"{0, 1.2, 1.6}"}, r.Do("set c.V 0,3,4").Out("c", 0))
    r = Run("Component_SquareGrid")
    DirectCast(r("c"), IGH_InitCodeAware).SetInitCode("1")
    Assert.Equal(4, r.Do("set c.S 1").Out("c", 1).Length)
  End Sub

  <Fact>
  Public Sub PlanesAreBuiltMovedAndFlipped()
    ' The origin is at A, X points toward B and Y toward C, so the normal is +Z.
    Dim p = Pl(Run("Component_Plane3Pt", "A=1,1,0", "B=2,1,0", "C=1,2,0"))
    Assert.Equal(New Point3d(1, 1, 0), p.Origin)
    Same(Vector3d.ZAxis, p.ZAxis)
    Assert.Equal(New Point3d(5, 5, 5), Pl(Run("Component_PlaneOrigin", "B=0,0,0", "O=5,5,5")).Origin)
    ' With default inputs, the flipped world XY plane has X and Y swapped and Z reversed.
    p = Pl(Run("Component_FlipPlane"))
    Same(Vector3d.YAxis, p.XAxis)
    Same(-Vector3d.ZAxis, p.ZAxis)
    ' Reversing X alone, with no swap, also reverses Z, because Z = X × Y.
    p = Pl(Run("Component_FlipPlane", "X=true", "S=false"))
    Same(-Vector3d.XAxis, p.XAxis)
    Same(-Vector3d.ZAxis, p.ZAxis)
    ' The default world XY plane is moved 2.5 along its normal.
    Assert.Equal(New Point3d(0, 0, 2.5), Pl(Run("Component_PlaneOffset", "O=2.5")).Origin)
    Same(Vector3d.XAxis, Pl(Run("Component_PlaneNormal", "Z=1,0,0")).ZAxis)
    ' X = 0,1,0 and Y = -1,0,0 give a plane whose X axis is world Y.
    p = Pl(Run("Component_ConstructPlane", "O=1,1,1", "X=0,1,0", "Y=-1,0,0"))
    Same(Vector3d.YAxis, p.XAxis)
    ' A plane typed as a bare origin keeps the world axes, so the outputs are the origin and the
    ' three unit axes.
    Assert.Equal({"{1, 2, 3}", "{1, 0, 0}", "{0, 1, 0}", "{0, 0, 1}"}, Run("Component_DeconstructPlane", "P=1,2,3").Outs())
    ' The XZ plane's normal is X × Z = -Y.
    Same(-Vector3d.YAxis, Pl(Run("Component_XZPlane")).ZAxis)
    Assert.Equal(New Point3d(1, 2, 3), Pl(Run("Component_YZPlane", "O=1,2,3")).Origin)
    Same(Vector3d.ZAxis, Pl(Run("Component_XYPlane")).ZAxis)
  End Sub

  <Fact>
  Public Sub PlanesAreFittedAndLaidThroughLinesAndPoints()
    ' Four points on z = 1 fit a plane through their centroid 0.5,0.5,1 with deviation 0. A single
    ' point still yields a plane at that point.
    Dim r = Run("Component_PlaneFitPoints", "P=0,0,1 | 1,0,1 | 0,1,1 | 1,1,1")
    Assert.Equal(New Point3d(0.5, 0.5, 1), Pl(r).Origin)
    Assert.Equal({"0"}, r.Out("c", 1))
    Assert.Equal(New Point3d(3, 3, 3), Pl(r.Do("set c.P 3,3,3")).Origin)
    ' A line along X with a point above it on Z spans the XZ plane, whose normal X × Z is -Y.
    Same(-Vector3d.YAxis, Pl(Run("Component_PlaneLinePoint", "L=0,0,0,2,0,0", "P=0,0,5")).ZAxis)
    Assert.Contains("直线和点共线，平面方向不明确。", Run("Component_PlaneLinePoint", "L=0,0,0,2,0,0", "P=5,0,0").Messages("c", Err))
    ' Directions X and Z again give normal -Y.
    Same(-Vector3d.YAxis, Pl(Run("Component_PlaneLineLine", "A=0,0,0,1,0,0", "B=0,0,0,0,0,1")).ZAxis)
    Assert.Contains("两直线共线，平面方向不明确。", Run("Component_PlaneLineLine", "A=0,0,0,1,0,0", "B=0,0,0,3,0,0").Messages("c", Err))
    ' The direction 3,3,0.9 is three times 1,1,0.3, so the two lines are parallel but not
    ' collinear.
    Assert.Contains("两直线平行，平面方向不明确。", Run("Component_PlaneLineLine", "A=0,0,0,1,1,0.3", "B=0,5,0,3,8,0.9").Messages("c", Err))
    ' The plane at z = 1 takes the point 1,2,3 to 1,2,1 with local coordinates 1,2,0, at distance
    ' 2.
    Assert.Equal({"{1, 2, 1}", "{1, 2, 0}", "2"}, Run("Component_PlaneClosestPoint", "S=1,2,3", "P=0,0,1").Outs())
  End Sub

  <Fact>
  Public Sub PlanesAreAdjustedAlignedRotatedAndIntersected()
    ' The plane's normal is replaced by 1,0,0.
    Same(Vector3d.XAxis, Pl(Run("Component_AdjustPlane", "P=0,0,0", "N=1,0,0")).ZAxis)
    ' The X axis is turned to point along 0,1,0, a rotation of π/2, which the second output
    ' reports.
    Dim r = Run("Component_AlignPlane", "P=0,0,0", "D=0,1,0")
    Same(Vector3d.YAxis, Pl(r).XAxis)
    Assert.Equal({"1.570796327"}, r.Out("c", 1))
    Dim als = r.Do("place a Component_AlignPlanes", "set a.P 0,0,0 | 0,0,1,0,0,-1")("a").Params.Output(0).VolatileData.AllData(True).Cast(Of GH_Plane)().ToList()
    ' Opposite normals: the projected X of the control plane is reversed.
    Same(-Vector3d.XAxis, als(1).Value.XAxis)
    ' Rotating world XY by π/2 about its normal turns X onto Y.
    Same(Vector3d.YAxis, Pl(Run("Component_RotatePlane", "P=0,0,0", "A=1.5707963267949")).XAxis)
    ' The planes are z = 1, x = 2 (through 2,0,0 with normal X) and y = 3 (through 0,3,0 with
    ' normal Y), so they meet at 2,3,1.
    r = Run("Component_3PlaneIntersect", "A=0,0,1", "B=2,0,0,1,0,0", "C=0,3,0,0,1,0")
    Assert.Equal({"{2, 3, 1}"}, r.Out("c", 0))
    ' World XY and the plane x = 0 meet along the Y axis. The tangent's direction sign is not
    ' fixed, so only the absolute Y is checked.
    Dim ln = DirectCast(Run("Component_PlanePlaneIntersect", "A=0,0,0", "B=0,0,0,1,0,0")("c").Params.Output(0).VolatileData.AllData(True).First(), GH_Line).Value
    Assert.Equal(1.0, Math.Abs(ln.UnitTangent.Y), 6)
  End Sub

  <Fact>
  Public Sub GridsGiveCornerPointsAndCheckTheirCounts()
    ' Two by two cells of size 1 give 4 cells and 3 × 3 = 9 corner points, the farthest at 2,2,0.
    Dim r = Run("Component_RectangularGrid", "Sx=1", "Sy=1", "Ex=2", "Ey=2")
    Assert.Equal(9, r.Out("c", 1).Length)
    Assert.Equal(4, r.Out("c", 0).Length)
    Assert.Contains("{2, 2, 0}", r.Out("c", 1))
    Assert.Contains("栅格尺度不能小于。", r.Do("set c.Ex 0").Messages("c", Err))
    ' Two planes give two grids, each cell and its corner points in branches of their own.
    r = Run("Component_SquareGrid", "P=0,0,0 | 0,0,5", "Ex=1", "Ey=1")
    ' Two planes give one cell branch each and two point branches each, so 2 and 4 branches in
    ' all.
    Assert.Equal({2, 4}, {r("c").Params.Output(0).VolatileData.PathCount, r("c").Params.Output(1).VolatileData.PathCount})
    r = Run("Component_SquareGrid", "S=2", "Ex=1", "Ey=1")
    ' Size 2 with one cell per side puts the corners 2 apart, listed X-major.
    Assert.Equal({"{0, 0, 0}", "{0, 2, 0}", "{2, 0, 0}", "{2, 2, 0}"}, r.Out("c", 1))
    Assert.Contains("栅格尺度不能小于。", r.Do("set c.Ey 0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub SunVectorPointsDownFromTheNoonSky()
    ' The elevation in output 1 is in radians and is checked in degrees against 90 - 52.37 + 23.44
    ' = 61.07, within ±0.1.
    Dim r = Run("Component_SunVector", "L=52.37, 4.89", "T=2020-06-21 11:40")
    ' At solar noon of the solstice the sun stands 90 - 52.37 + 23.44 degrees high, due south.
    Assert.InRange(Double.Parse(r.Out("c", 1)(0), Globalization.CultureInfo.InvariantCulture) * 180 / Math.PI, 60.97, 61.17)
    Dim d = DirectCast(r("c").Params.Output(0).VolatileData.AllData(True).First(), GH_Vector).Value
    ' A sun due south makes the direction from sun to ground point north and down: Y positive, Z
    ' negative, X near 0.
    Assert.True(d.Y > 0.4 AndAlso d.Z < 0 AndAlso Math.Abs(d.X) < 0.03)
    ' Twelve hours later the sun is below the horizon, so the third output is False.
    Assert.Equal({"False"}, r.Do("set c.T 2020-06-21 23:40").Out("c", 2))
  End Sub

  <Fact>
  Public Sub CoordinateMaskIsPickedFromTheMenuAndSaved()
    ' The mask picked from the submenu becomes the parameter's value, and the copy `n` keeps it.
    Dim r = New HostRun().Do("place m CoordinateMaskParam", "menu m 设置掩码(S) > ZX")
    Dim m = DirectCast(r.Host.Objects("m"), IGH_Param)
    Assert.Equal("ZX", m.VolatileData.AllData(True).First().ToString())
    r.Do("copy n m")
    Assert.Equal("ZX", DirectCast(r.Host.Objects("n"), IGH_Param).VolatileData.AllData(True).First().ToString())
    Dim goo As New CoordinateMaskType()
    ' Separators and spaces are skipped when reading text, so "z, y x" casts to ZYX, while "xx" is
    ' rejected. The integer 4 casts to XYZ.
    Assert.True(goo.CastFrom("z, y x"))
    Assert.Equal(PointComponents.CoordinateMask.ZYX, goo.Value)
    Assert.False(goo.CastFrom("xx"))
    Assert.True(goo.CastFrom(4))
    Assert.Equal(PointComponents.CoordinateMask.XYZ, goo.Value)
  End Sub

  <Fact>
  Public Sub CloudDisplayDrawsSpritesAndChecksColoursAndSize()
    ' One colour for two points is accepted, and each sprite is logged with colour 255,255,0,0,
    ' alpha first.
    Dim r = Run("Component_CloudDisplay", "P=0,0,0 | 1,0,0", "C=255,0,0")
    r.Do("draw c")
    Assert.Contains("draw: 2 sprites, size 1 (world)", r.Log.ToString())
    Assert.Contains("sprite at {1, 0, 0} colour 255,255,0,0", r.Log.ToString())
    r.Do("menu c 模糊一点(B)", "copy d c")
    Assert.Equal("模糊", r("d").Message)
    ' Four colours for two points is a count mismatch and raises an error.
    Assert.Contains("你必须提供相同量的颜色和点", r.Do("set c.C 255,0,0 | 0,255,0 | 0,0,255 | 1,1,1").Messages("c", Err))
    ' Five points against four colours is also mismatched; drawing after that solution must not
    ' log an exception.
    Assert.DoesNotContain("Exception", r.Do("set c.P 0,0,0 | 1,0,0 | 2,0,0 | 3,0,0 | 4,0,0", "draw c").Log.ToString())
    Assert.Contains("尺寸必须为正数", r.Do("set c.S 0").Messages("c", Err))
    ' A zero-size dot would have no sphere mesh.
    Assert.Contains("尺寸必须大于零。", Run("Component_DotDisplay", "P=0,0,0", "S=0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub VectorDisplaysDrawArrowsWithTheirHeadsAndGradient()
    ' By default each arrow is drawn in 255,150,0,0 with no head settings in the log.
    Dim r = Run("Component_VectorDisplay", "A=0,0,0 | 0,1,0", "V=1,0,0 | 3,0,0")
    r.Do("draw c")
    Assert.Contains("draw: arrow {0, 1, 0} to {3, 1, 0} colour 255,150,0,0" & Environment.NewLine, r.Log.ToString())
    ' The menu switches the arrowheads to a screen size of 15.
    r.Do("menu c 箭头(A) > 屏幕尺寸(S)", "draw c")
    Assert.Contains("arrow {0, 0, 0} to {1, 0, 0} colour 255,150,0,0 head screen 15 relative 0", r.Log.ToString())
    ' With the gradient on, the shorter arrow (length 1) takes 255,255,0,0 and the longer (length
    ' 3) takes 255,124,252,0. The copy `d` carries both menu settings.
    r.Do("menu c 应用渐变(A)", "copy d c", "set d.A 0,0,0 | 0,1,0", "set d.V 1,0,0 | 3,0,0", "draw d")
    Assert.Contains("arrow {0, 0, 0} to {1, 0, 0} colour 255,255,0,0 head screen 15", r.Log.ToString())
    Assert.Contains("arrow {0, 1, 0} to {3, 1, 0} colour 255,124,252,0 head screen 15", r.Log.ToString())
    r("d").Attributes.Selected = True
    ' Selecting the component replaces the arrow colour with 255,0,150,0 when it is drawn.
    r.Do("draw d")
    Assert.Contains("arrow {0, 0, 0} to {1, 0, 0} colour 255,0,150,0", r.Log.ToString())
    ' A file without a Gradient chunk draws with the default ramp.
    r = Run("Component_VectorDisplay", "A=0,0,0 | 0,1,0")
    ' A chunk that holds only ApplyGradient stands for saved data written before a gradient was
    ' stored, so reading it must fall back to the default ramp.
    Dim old As New GH_IO.Serialization.GH_LooseChunk("Object")
    old.SetBoolean("ApplyGradient", True)
    r("c").Read(old)
    r.Do("set c.V 1,0,0 | 3,0,0", "draw c")
    Assert.Contains("arrow {0, 1, 0} to {3, 1, 0} colour 255,124,252,0", r.Log.ToString())
    ' This display takes its colour and thickness from inputs, and its log shows colour 0,0,255,
    ' thickness 3 and head 1.
    r = Run("Component_VectorDisplay2", "P=1,1,1", "V=0,0,5", "C=0,0,255", "W=3").Do("draw c")
    Assert.Contains("arrow {1, 1, 1} to {1, 1, 6} colour 0,0,255 thickness 3 head 1", r.Log.ToString())
  End Sub

  <Fact>
  Public Sub CurvesAreDividedByCountLengthDistanceAndDeviation()
    ' Five divisions of a length-10 line give 6 points, 2 apart, and every tangent is 1,0,0.
    Dim r = Run("Component_DivideCurve", "C=0,0,0,10,0,0", "N=5")
    Assert.Equal({"{0, 0, 0}", "{2, 0, 0}", "{4, 0, 0}", "{6, 0, 0}", "{8, 0, 0}", "{10, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"{1, 0, 0}"}, r.Out("c", 1).Distinct())
    ' Kinks: the polyline's corner joins the single division's two ends.
    Assert.Equal({"{0, 0, 0}", "{1, 0, 0}", "{1, 1, 0}"}, r.Do("set c.C {0,0,0} {1,0,0} {1,1,0}", "set c.N 1", "set c.K true").Out("c", 0))
    Assert.Contains("此分隔数必须至少为0。", r.Do("set c.N -1").Messages("c", GH_RuntimeMessageLevel.Warning))
    ' Length 3 along 10 gives parameters 0, 3, 6 and 9, and the leftover 1 is dropped. Length 0 is
    ' an error.
    Assert.Equal({"0", "3", "6", "9"}, Run("Component_DivideCurveLength", "C=0,0,0,10,0,0", "L=3").Out("c", 2))
    Assert.Contains("分隔长度太短,已终止操作", Run("Component_DivideCurveLength", "C=0,0,0,10,0,0", "L=0").Messages("c", Err))
    ' Distance 4 gives 0, 4 and 8, because the next point at 12 lies past the end.
    Assert.Equal({"{0, 0, 0}", "{4, 0, 0}", "{8, 0, 0}"}, Run("Component_DivideCurveDistance", "C=0,0,0,10,0,0", "D=4").Out("c", 0))
    Assert.Contains("分隔距离太短", Run("Component_DivideCurveDistance", "C=0,0,0,10,0,0", "D=0").Messages("c", Err))
    ' Each chord is measured against its own piece of the curve, so the halves of a line lie on their chords.
    r = Run("Component_DivideCurveDeviation", "C=0,0,0,10,0,0", "N=2")
    Assert.Equal({"0", "5", "10"}, r.Out("c", 2))
    Assert.Equal({"0", "0"}, r.Out("c", 3))
    Assert.Contains("Count must be larger than one", r.Do("set c.N 1").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub CurveFramesAtAParameterAndAtDivisions()
    ' At t = 0.5 on the first leg of the polyline the origin is 0.5,0.5,0, and X is that leg's
    ' unit tangent (1,1,0)/√2.
    Dim f = Pl(Run("Component_CurveFrame", "C={0,0,0} {1,1,0} {2,0,0}", "t=0.5"))
    Assert.Equal(New Point3d(0.5, 0.5, 0), f.Origin)
    Same(New Vector3d(1, 1, 0) / Math.Sqrt(2), f.XAxis)
    ' On the sloped line from 0,0,0 to 10,0,10, the horizontal frame keeps Z as world up, with X
    ' along the line's horizontal direction.
    f = Pl(Run("Component_CurveFrameHorizontal", "C=0,0,0,10,0,10", "t=0"))
    Same(Vector3d.ZAxis, f.ZAxis)
    Same(Vector3d.XAxis, f.XAxis)
    ' At t = 5 the perpendicular frame's normal is the tangent 1,0,0. The parameter 20 lies past
    ' the line's domain 0..10 and gives a warning.
    Dim r = Run("Component_CurvePerpFrame", "C=0,0,0,10,0,0", "t=5")
    Assert.Equal(New Point3d(5, 0, 0), Pl(r).Origin)
    Same(Vector3d.XAxis, Pl(r).ZAxis)
    Assert.Contains("参数不在曲线区间内，结果可能在意料之外。", r.Do("set c.t 20").Messages("c", GH_RuntimeMessageLevel.Warning))
    Assert.Equal({"0", "5", "10"}, Run("Component_CurveFrames", "C=0,0,0,10,0,0", "N=2").Out("c", 1))
    ' The sloped line has length √200 ≈ 14.14, and the frames sit at half and full length, so the
    ' line's parameter grows with length.
    Assert.Equal({"0", "7.071067812", "14.14213562"}, Run("Component_CurveFramesHorizontal", "C=0,0,0,10,0,10", "N=2").Out("c", 1))
    r = Run("Component_CurvePerpFrames", "C=0,0,0,10,0,0", "N=2")
    Assert.Equal({"O:{0, 0, 0} Z:{1, 0, 0}", "O:{5, 0, 0} Z:{1, 0, 0}", "O:{10, 0, 0} Z:{1, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"O:{5, 0, 0} Z:{1, 0, 0}"}, r.Do("set c.N 2", "set c.A false").Out("c", 0).Skip(1).Take(1))
    ' On a closed curve the frames turn to close the seam whichever way they twist, so the last comes back near the first.
    For Each s In {1, -1}
      ' A closed degree-3 curve through six points whose heights take the sign s twists one way
      ' for s = 1 and the other way for s = -1.
      r = New HostRun().Do("place n Component_Curve", $"set n.V 4,0,0 | 2,3,{3 * s} | -2,3,0 | -4,0,{2 * s} | -2,-3,{-s} | 2,-3,{s}", "set n.D 3",
                           "set n.P true", "place c Component_CurvePerpFrames", "wire n.C c.C", "set c.N 10")
      Dim fs = r("c").Params.Output(0).VolatileData.AllData(True).Select(Function(g) DirectCast(g, GH_Plane).Value).ToArray()
      ' The last frame's X axis is projected into the first frame's plane. The angle it makes with
      ' the first X measures how far the seam is left open.
      Dim gap = Vector3d.VectorAngle(fs(0).XAxis, fs(0).ClosestPoint(fs(0).Origin + fs(9).XAxis) - fs(0).Origin)
      Assert.True(gap < 0.1, $"seam gap {gap}")
    Next
    ' The obsolete component also returns the frame at the line's end.
    Assert.Contains("O:{10, 0, 0} Z:{1, 0, 0}", Run("Component_CurvePerpendicular_OBSOLETE", "C=0,0,0,10,0,0", "N=2").Out("c", 0))
  End Sub

  <Fact>
  Public Sub SurfacesAreDividedIntoPointsAndFrames()
    ' A surface typed as a rectangle: 4 by 2 on the world XY plane.
    Dim r = Run("Component_DivideSurface", "S=4,2", "U=2", "V=1")
    ' Two U and one V divisions give 3 branches of 2 points each. The last branch holds the edge
    ' at x = 4, and every normal is 0,0,1.
    Assert.Equal({"{4, 0, 0}", "{4, 2, 0}"}, r.Out("c", 0).Skip(4))
    Assert.Equal(3, r("c").Params.Output(0).VolatileData.PathCount)
    Assert.Equal({"{0, 0, 1}"}, r.Out("c", 1).Distinct())
    ' The obsolete component lists the same points, with x = 2 in third and fourth place.
    Assert.Equal({"{2, 0, 0}", "{2, 2, 0}"}, Run("Component_DivideSurface_OBSOLETE", "S=4,2", "U=2", "V=1").Out("c", 0).Skip(2).Take(2))
    Assert.Equal("O:{2, 2, 0} Z:{0, 0, 1}", Run("Component_SurfaceFrames", "S=4,2", "U=2", "V=1").Out("c", 0)(3))
    Assert.Equal({"{0, 0, 0}", "{0, 2, 0}", "{2, 0, 0}"}, Run("Component_SurfaceFrames_OBSOLETE", "S=4,2", "U=2", "V=1").Out("c", 1).Take(3))
    ' A rectangle wired from a grid is a surface too.
    r = Run("Component_RectangularGrid", "Sx=3", "Sy=1", "Ex=1", "Ey=1").Do("place d Component_DivideSurface", "wire c.0 d.S", "set d.U 1", "set d.V 1")
    ' The grid's single 3 by 1 cell, wired in as a surface, has its far corner at 3,1,0.
    Assert.Contains("{3, 1, 0}", r.Out("d", 0))
  End Sub

  <Fact>
  Public Sub HexagonalTriangularAndRadialGrids()
    ' Hexagons of side 1 have perimeter 6. The second centre is 1.5 across and √3/2 ≈ 0.866 up.
    Dim r = Run("Component_HexagonalGrid", "Ex=2", "Ey=1")
    Assert.Equal({"{0, 0, 0}", "{1.5, 0.8660254038, 0}"}, r.Out("c", 1))
    Assert.Equal("Polyline Curve (L:6) {1, 0, 0} to {1, 0, 0}", r.Out("c", 0)(0))
    Assert.Contains("栅格尺度不能小于。", r.Do("set c.Ex 0").Messages("c", Err))
    r = Run("Component_TriangularGrid", "Ex=2", "Ey=1")
    ' The triangle centres lie at heights √3/6 ≈ 0.2887 and √3/3 ≈ 0.577. A plane with a zero
    ' normal is invalid.
    Assert.Equal({"{0.5, 0.2886751346, 0}", "{1, 0.5773502692, 0}"}, r.Out("c", 1))
    Assert.Contains("无效的栅格平面", r.Do("set c.P 0,0,0,0,0,0").Messages("c", Err))
    r = Run("Component_RadialGrid", "Er=1", "Ep=3")
    ' After the first three points, the ring of radius 1 holds three points 120° apart, starting
    ' at 90°. Fewer than 3 polar steps is an error.
    Assert.Equal({"{0, 1, 0}", "{0.8660254038, -0.5, 0}", "{-0.8660254038, -0.5, 0}"}, r.Out("c", 1).Skip(3))
    Assert.Contains("栅格极向尺度不能小于3。", r.Do("set c.Ep 2").Messages("c", Err))
    r = Run("Component_RadialGrid_OBSOLETE", "Er=1", "Ep=3")
    Assert.Equal(3, r.Out("c", 1).Length)
    Assert.Contains("栅格径向尺度不能小于1。", r.Do("set c.Er 0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub ObsoleteGridsGivePolylineCells()
    Dim r = Run("Component_RectangularGrid_OBSOLETE", "Ex=1", "Ey=1")
    ' The obsolete cell is 1 wide and 2 tall, with perimeter 6, as its corners on the next line
    ' show.
    Assert.Equal({"Polyline Curve (L:6) {0, 0, 0} to {0, 0, 0}"}, r.Out("c", 0))
    Assert.Equal({"{0, 0, 0}", "{0, 2, 0}", "{1, 0, 0}", "{1, 2, 0}"}, r.Out("c", 1))
    Assert.Contains("栅格尺度不能小于。", Run("Component_SquareGrid_OBSOLETE", "Ex=0").Messages("c", Err))
    r = Run("Component_PointGridRectangular_OBSOLETE", "X=1", "Y=1")
    ' A 1 by 1 point grid yields 3 × 3 = 9 points, and the fourth frame sits at the cell centre
    ' 0.5,0.5.
    Assert.Equal(9, r.Out("c", 0).Length)
    Assert.Equal("O:{0.5, 0.5, 0} Z:{0, 0, 1}", r.Out("c", 2)(3))
    ' The obsolete hexagon of radius 1 has 6 points and perimeter 6.
    r = Run("Component_PointGridHexagonal_OBSOLETE", "R=1")
    Assert.Equal(6, r.Out("c", 0).Length)
    Assert.Equal({"Polyline Curve (L:6) {1, 0, 0} to {1, 0, 0}"}, r.Out("c", 1))
  End Sub

  <Fact>
  Public Sub PointsAndNumbersByTheMask()
    Assert.Equal({"1", "2", "3", "4", "5", "6"}, Run("Component_PointsToNumbers", "P=1,2,3 | 4,5,6").Out("c", 0))
    ' The numbers are read three at a time as X, Y, Z, so 4 numbers are rejected.
    Dim r = Run("Component_NumbersToPoints", "N=1 | 2 | 3 | 4 | 5 | 6")
    Assert.Equal({"{1, 2, 3}", "{4, 5, 6}"}, r.Out("c", 0))
    Assert.Contains("数值的数量必须是3的倍数。", r.Do("set c.N 1 | 2 | 3 | 4").Messages("c", Err))
    ' With mask zx the numbers fill Z then X and leave Y at 0: 1 and 2 become 2,0,1. The reverse
    ' mask reads 3 and 1 from 1,2,3.
    Assert.Equal({"{2, 0, 1}"}, r.Do("set c.M zx").Out("c", 0).Take(1))
    Assert.Equal({"3", "1"}, Run("Component_PointsToNumbers", "P=1,2,3", "M=zx").Out("c", 0))
  End Sub

  <Fact>
  Public Sub PointsAreSortedAlongACurveAndPulledToFreeformGeometry()
    ' The points are ordered by where they project onto the line (x = 1, 5, 9), and output 1 gives
    ' their input indices 1, 0, 2.
    Dim r = Run("Component_SortPointsAlongCurve", "P=5,1,0 | 1,1,0 | 9,-1,0", "C=0,0,0,10,0,0")
    Assert.Equal({"{1, 1, 0}", "{5, 1, 0}", "{9, -1, 0}"}, r.Out("c", 0))
    Assert.Equal({"1", "0", "2"}, r.Out("c", 1))
    ' The point 3,4,0 drops onto the X-axis line at 3,0,0, a distance of 4.
    Assert.Equal({"{3, 0, 0}", "4"}, Run("Component_PullPoint", "P=3,4,0", "G=0,0,0,10,0,0").Outs())
    r = Run("Component_PullPoint", "P=1,1,5")
    ' The surface is set straight on the geometry input as persistent data, and `ExpireSolution`
    ' makes the next run see it. The point 1,1,5 then pulls to 1,1,0 at distance 5.
    DirectCast(r("c").Params.Input(1), GH_PersistentParam(Of IGH_GeometricGoo)).SetPersistentData(New GH_Surface(New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2))))
    r("c").ExpireSolution(False)
    Assert.Equal({"{1, 1, 0}", "5"}, r.Do("set c.P 1,1,5").Outs())
  End Sub

  <Fact>
  Public Sub PlaneSliceRegionIsBoundedByThePlanes()
    ' The planes x = ±1 and y = 1, y = -2 enclose a 2 by 3 rectangle of perimeter 10, traced from
    ' 1,-2. Two planes give too few intersections.
    Dim r = Run("Component_PlaneSliceRegion", "B=1,0,0,1,0,0 | -1,0,0,1,0,0 | 0,1,0,0,1,0 | 0,-2,0,0,1,0")
    Assert.Equal({"Polyline Curve (L:10) {1, -2, 0} to {1, -2, 0}"}, r.Out("c", 0))
    Assert.Contains("创建平面区域需要至少3个有效交集", r.Do("set c.B 1,0,0,1,0,0 | 0,1,0,0,1,0").Messages("c", Err))
  End Sub

  <Fact>
  Public Sub DotDisplayDrawsAndBakesSphereMeshes()
    ' The copy keeps the mode toggled from the menu and shows it as its message.
    Dim r = Run("Component_DotDisplay", "P=0,0,0 | 1,0,0", "C=255,0,0", "S=0.5").Do("menu c 懒惰(L)", "copy d c")
    Assert.Equal("贪婪", r("d").Message)
    r.Do("set d.P 0,0,0 | 1,0,0", "draw d")
    ' Two spheres of 61 by 31 vertices each, built in the solution.
    Assert.Contains("draw: false-colour mesh of 3782 vertices, 3782 colours", r.Log.ToString())
    Dim ids As New List(Of Guid)
    DirectCast(r("d"), GH_Component).BakeGeometry(Rhino.RhinoDoc.ActiveDoc, Nothing, ids)
    ' Baking both spheres adds a single object to the document.
    Assert.Equal(1, ids.Count)
    Assert.Contains("尺寸必须大于零。", r.Do("set c.S -1").Messages("c", Err))
  End Sub

  ''' <summary>
  ''' The pattern only matches numbers printed with an exponent from E-10 to E-19, such as 6.1E-17,
  ''' turning them into "0". A value like 5E-05 is left as it is.
  ''' </summary>
  Private Shared Function Round(s As String) As String
    Return Text.RegularExpressions.Regex.Replace(s, "-?\d+(\.\d+)?E-1\d", "0")
  End Function
End Class

Friend Module VectorTestExtensions
  ''' <summary>All first items of a component's outputs, in order.</summary>
  <Runtime.CompilerServices.Extension>
  Public Function Outs(r As HostRun) As String()
    ' Reads the first item of each output of the component "c", in output order. An empty output
    ' yields Nothing in its slot.
    Return Enumerable.Range(0, r("c").Params.Output.Count).Select(Function(i) r.Out("c", i).FirstOrDefault()).ToArray()
  End Function

  ''' <summary>A point read from its printed text.</summary>
  <Runtime.CompilerServices.Extension>
  Public Function Tap(p As GH_Point, text As String) As Point3d
    ' The success flag of `CastFrom` is dropped, so text that does not parse returns whatever
    ' value p already held.
    p.CastFrom(text)
    Return p.Value
  End Function
End Module
