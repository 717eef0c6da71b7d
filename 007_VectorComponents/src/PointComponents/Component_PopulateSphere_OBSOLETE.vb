' A hidden, obsolete Grasshopper component that spreads N points evenly over a sphere and also
' outputs their unit normals. CreateCloud places random points on a unit sphere. It then loops:
' add the stored velocity, push every pair of points apart with DispersePoints, project back onto
' the sphere with ConstrainPoints, and measure the largest move with MaxDeviation. SolveInstance
' then scales and shifts the unit cloud to the given radius and center. Both random generators use
' fixed seeds, so a given N always yields the same cloud.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Drawing
Imports Grasshopper.Kernel.Data
Imports System.Collections.Generic
Imports System

Namespace PointComponents


<Obsolete()>
Public Class Component_PopulateSphere_OBSOLETE
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Spherical Cloud", "SphCloud", "Distribution of points on a sphere", "向量", "栅格")
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.SphericalDistribution_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{FD68754E-6C60-44b2-9927-0A58146E0250}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    pManager.AddPointParameter("Center", "C", "Center of sphere", GH_ParamAccess.item, Point3d.Origin)
    pManager.AddNumberParameter("半径", "R", "Radius of sphere", GH_ParamAccess.item, 10.0)
    pManager.AddIntegerParameter("总数", "N", "Number of particles to distribute", GH_ParamAccess.item, 20)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddPointParameter("云", "C", "Particle cloud", GH_ParamAccess.list)
    pManager.AddVectorParameter("法向", "N", "Particle normals", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    Dim C As Point3d = Point3d.Unset
    Dim R As Double = 0.0
    Dim N As Integer = 0

    If (Not DA.GetData(0, C)) Then Return
    If (Not DA.GetData(1, R)) Then Return
    If (Not DA.GetData(2, N)) Then Return

    If (Not C.IsValid) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid center point")
      Return
    End If
    If (R <= 0.0) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sphere radius must be larger than zero")
      Return
    End If
    ' At least two points are required for the pairwise repulsion to have anything to act on.
    If (N <= 1) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Cloud needs to have at least 2 particles")
      Return
    End If

    Dim cloud() As P = CreateCloud(N)
    If (cloud Is Nothing = False) Then
      Dim pts As New List(Of GH_Point)(N)
      Dim nrms As New List(Of GH_Vector)(N)

      For i As Integer = 0 To cloud.Length - 1
        ' The unit-sphere coordinates are scaled by R and offset by C; with C at the origin and R
        ' = 10, a cloud point (0.6, 0, 0.8) becomes (6, 0, 8).
        Dim pt As New Point3d(C.X + R * cloud(i).x, C.Y + R * cloud(i).y, C.Z + R * cloud(i).z)
        ' The normal is the direction from the center to the point, which is nonzero because R > 0
        ' and each cloud point has unit length.
        Dim nr As Vector3d = pt - C
        nr.Unitize()

        pts.Add(New GH_Point(pt))
        nrms.Add(New GH_Vector(nr))
      Next

      DA.SetDataList(0, pts)
      DA.SetDataList(1, nrms)
    End If
  End Sub

  Private Function CreateCloud(ByVal N As Integer) As P()
    Dim cloud(N - 1) As P
    ' Velocities start as zero structures, so the first iteration moves the points by repulsion
    ' alone.
    Dim velocity(N - 1) As P

    ' The fixed seed makes the starting cloud depend only on N; each coordinate is drawn in [-1,
    ' 1).
    Dim R As New Random(3456)
    For i As Integer = 0 To N - 1
      cloud(i).x = 2.0 * R.NextDouble() - 1.0
      cloud(i).y = 2.0 * R.NextDouble() - 1.0
      cloud(i).z = 2.0 * R.NextDouble() - 1.0
    Next
    ' The points are projected onto the unit sphere before any relaxation.
    ConstrainPoints(cloud)

    Dim iter(0) As Integer
    Do
      iter(0) += 1
      ' The loop stops after 10000 iterations, even if the points have not settled.
      If (iter(0) > 10000) Then Exit Do

      ' P is a structure, so the cloned array holds independent copies and cloud keeps the
      ' previous positions for comparison.
      Dim nextCloud() As P = CType(cloud.Clone(), P())
      For i As Integer = 0 To nextCloud.Length - 1
        nextCloud(i).Add(velocity(i))
      Next

      DispersePoints(nextCloud)
      ConstrainPoints(nextCloud)

      Dim movement As Double = MaxDeviation(cloud, nextCloud)
      ' Each velocity becomes half of the vector from the new position back to the old one, and it
      ' is added to the points at the start of the next iteration.
      velocity = Motion(cloud, nextCloud, 0.5)

      cloud = nextCloud
      ' The loop ends once no point moved more than 0.005, measured as the sum of absolute
      ' coordinate changes.
      If (movement < 0.005) Then Exit Do
    Loop

    Return cloud
  End Function

  ''' <summary>
  ''' This is pairwise repulsion. For each pair, dir is cloud(j) minus cloud(i), divided by its
  ''' squared length, giving magnitude 1/distance. It pushes j away from i and i away from j. Two
  ''' points 0.5 apart get a push of 2, scaled to 1.6 at the end.
  ''' </summary>
  Private Sub DispersePoints(ByVal cloud() As P)
    Dim normal(cloud.Length - 1) As P
    ' The seed is reset on every call, so coincident points receive the same sequence of offsets
    ' each time.
    Dim R As New Random(54692)

    For i As Integer = 0 To cloud.Length - 2
      For j As Integer = i + 1 To cloud.Length - 1
        Dim dir As New P(cloud(i), cloud(j))
        Dim det As Double = dir.LengthSquared()

        ' Coincident points cannot define a direction. Point i instead gets random integer offsets
        ' from -20 to 19 on each axis, and j gets no push from this pair.
        If (det < 1.0E-32) Then
          normal(i).Add(R.Next(-20, 20), R.Next(-20, 20), R.Next(-20, 20))
        Else
          dir.Div(det)
          normal(j).Add(dir)
          dir.Mul(-1)
          normal(i).Add(dir)
        End If
      Next
    Next
    For i As Integer = 0 To cloud.Length - 1
      ' Accumulated pushes are damped to 80 percent before being applied. The points leave the
      ' sphere until ConstrainPoints runs.
      normal(i).Mul(0.8)
      cloud(i).Add(normal(i))
    Next
  End Sub

  ''' <summary>
  ''' Each point is scaled to unit length. A point at the origin has no direction, so it is placed
  ''' at (1, 0, 0).
  ''' </summary>
  Private Sub ConstrainPoints(ByVal cloud() As P)
    For i As Integer = 0 To cloud.Length - 1
      Dim length As Double = cloud(i).Length()
      If (length = 0.0) Then
        cloud(i).x = 1.0
        cloud(i).y = 0.0
        cloud(i).z = 0.0
      Else
        cloud(i).Div(length)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Adds up the absolute coordinate differences of all points at matching indices; B must have at
  ''' least as many elements as A.
  ''' </summary>
  Private Function Deviation(ByVal A() As P, ByVal B() As P) As Double
    Dim deviate As Double = 0.0
    For i As Integer = 0 To A.Length - 1
      deviate += System.Math.Abs(B(i).x - A(i).x)
      deviate += System.Math.Abs(B(i).y - A(i).y)
      deviate += System.Math.Abs(B(i).z - A(i).z)
    Next
    Return deviate
  End Function

  ''' <summary>
  ''' Returns the largest per-point sum of absolute coordinate changes. A move of (0.002, -0.001,
  ''' 0.001) counts as 0.004.
  ''' </summary>
  Private Function MaxDeviation(ByVal A() As P, ByVal B() As P) As Double
    Dim deviate As Double = 0.0
    For i As Integer = 0 To A.Length - 1
      Dim D As Double = 0.0
      D += System.Math.Abs(B(i).x - A(i).x)
      D += System.Math.Abs(B(i).y - A(i).y)
      D += System.Math.Abs(B(i).z - A(i).z)
      deviate = System.Math.Max(deviate, D)
    Next
    Return deviate
  End Function

  Private Function Motion(ByVal A() As P, ByVal B() As P, ByVal dampen As Double) As P()
    Dim vel(A.Length - 1) As P
    For i As Integer = 0 To A.Length - 1
      vel(i) = New P(B(i), A(i))
      vel(i).Mul(dampen)
    Next
    Return vel
  End Function

  ''' <summary>
  ''' A small mutable vector structure. Its methods change the instance in place, which works on
  ''' array elements such as cloud(i) but not on copies.
  ''' </summary>
  Public Structure P
    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New(ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
      x = nx
      y = ny
      z = nz
    End Sub
    Public Sub New(ByVal other As P)
      x = other.x
      y = other.y
      z = other.z
    End Sub

    ''' <summary>
    ''' This constructor builds the vector that runs from A to B, that is, B minus A.
    ''' </summary>
    Public Sub New(ByVal A As P, ByVal B As P)
      x = B.x - A.x
      y = B.y - A.y
      z = B.z - A.z
    End Sub

    Public Function Distance(ByVal other As P) As Double
      Dim dx As Double = Me.x - other.x
      Dim dy As Double = Me.y - other.y
      Dim dz As Double = Me.z - other.z
      Return System.Math.Sqrt(dx * dx + dy * dy + dz * dz)
    End Function

    Public Function DistanceSquared(ByVal other As P) As Double
      Dim dx As Double = Me.x - other.x
      Dim dy As Double = Me.y - other.y
      Dim dz As Double = Me.z - other.z
      Return (dx * dx + dy * dy + dz * dz)
    End Function

    Public Function Length() As Double
      Return System.Math.Sqrt(x * x + y * y + z * z)
    End Function

    Public Function LengthSquared() As Double
      Return (x * x + y * y + z * z)
    End Function

    Public Sub Add(ByVal other As P)
      x += other.x
      y += other.y
      z += other.z
    End Sub
    Public Sub Add(ByVal ax As Double, ByVal ay As Double, ByVal az As Double)
      x += ax
      y += ay
      z += az
    End Sub

    Public Sub Mul(ByVal factor As Double)
      x *= factor
      y *= factor
      z *= factor
    End Sub

    ''' <summary>
    ''' Division multiplies by the reciprocal, so a zero factor gives infinite or NaN components.
    ''' </summary>
    Public Sub Div(ByVal factor As Double)
      Mul(1.0 / factor)
    End Sub
  End Structure
End Class
End Namespace
