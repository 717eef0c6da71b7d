' Builds the closed polygon enclosed on a plane by a set of cutting planes. Each boundary plane is
' intersected with the region plane to get a line, and the pairwise meeting points of those lines
' set a working radius. The lines are then expressed in the plane's own (u, v) coordinates and
' used to slice a 2D cell seeded at the plane origin. The resulting polygon is mapped from world
' XY back onto the region plane, and at least three intersection lines are needed.
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Geometry.Voronoi

Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace PlaneComponents
    Public Class Component_PlaneSliceRegion : Inherits GH_Component
        '''
        ''' Initializes a new instance of the Component_PlaneSliceRegion class.
        '''
        Public Sub New()
            MyBase.New("平面区域", "PlReg", _
                "从相交平面创建边界区域。", "相交", "数学的")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "区域平面和原点", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddPlaneParameter("边界", "B", "区域外包平面", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("区域", "R", "已包围的区域", GH_ParamAccess.item)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.PlaneRegion_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{80E3614A-25AE-43E7-BB0A-760E68ADE864}")
            End Get
        End Property

        '''
        ''' This is the method that actually does the work.
        '''
        ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
        ''' to store data in output parameters.</param>
        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim pl As Plane = Plane.Unset
            Dim bnd As New List(Of Plane)()

            If Not DA.GetData(0, pl) Then Return
            If Not DA.GetDataList(1, bnd) Then Return
            If Not pl.IsValid Then Return

            '// Intersect all the boundary planes
            Dim lines As New List(Of Line)()

            For Each bp As Plane In bnd
                Dim ln As Line = Nothing

                ' Invalid boundary planes, and planes that do not meet the region plane (such as
                ' parallel ones), contribute no line.
                If bp.IsValid AndAlso Intersection.PlanePlane(pl, bp, ln) Then
                    lines.Add(ln)
                End If
            Next

            '// Calculate an appropriate "radius" for the region and find all
            '// line-line intersection points
            Dim radius As Double = 10.0
            Dim pts As New List(Of Point3d)()

            For i As Integer = 0 To lines.Count - 2
                For j As Integer = i + 1 To lines.Count - 1
                    Dim ai, bi, ei As Double
                    ' The success flag is not checked; the midpoint of the two closest points
                    ' stands for the crossing of each pair.
                    Intersection.LineLine(lines(i), lines(j), ai, bi)

                    Dim pa, pb, pm As Point3d
                    pa = lines(i).PointAt(ai)
                    pb = lines(j).PointAt(bi)
                    pm = 0.5 * (pa + pb)

                    ei = pl.Origin.DistanceTo(pm)
                    ' Crossings farther than 1e10 from the origin, as nearly parallel lines
                    ' produce, are dropped so they cannot inflate the radius.
                    If ei > (10.0 ^ 10.0) Then Continue For

                    radius = Math.Max(radius, ei)
                    pts.Add(pm)
                Next
            Next

            ' This check runs after the radius loop. With fewer than three lines an error is
            ' raised and no output is set.
            If lines.Count < 3 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, _
                                     "创建平面区域需要至少3个有效交集")
                Return
            End If

            Dim serv As New List(Of Line2)()

            For Each boundaryLine As Line In lines
                Dim u0, v0, u1, v1 As Double
                ' Both line ends are projected into the region plane's coordinates, so slicing
                ' happens in 2D with the plane origin at (0,0).
                pl.ClosestParameter(boundaryLine.From, u0, v0)
                pl.ClosestParameter(boundaryLine.To, u1, v1)
                serv.Add(New Line2(u0, v0, u1, v1))
            Next

            Dim cell As New Cell2(New Node2(0.0, 0.0), radius)
            For Each l As Line2 In serv
                cell.Slice(l)
            Next

            Dim regionPolyline As Polyline = cell.ToPolyline()

            ' A closed triangle has four polyline points, so fewer points means no usable region
            ' and nothing is output.
            If regionPolyline Is Nothing OrElse regionPolyline.Count < 4 Then Return

            ' PlaneToPlane from WorldXY maps the (u, v) coordinates back into the region plane's
            ' frame.
            regionPolyline.Transform(Transform.PlaneToPlane(Plane.WorldXY, pl))

            DA.SetData(0, regionPolyline)
        End Sub

    End Class
End Namespace
