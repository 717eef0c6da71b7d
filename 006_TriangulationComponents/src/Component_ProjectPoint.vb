' Projects a single point along a direction onto the nearest of several geometries. A line is
' built from the point, long enough to cross the bounding box of all non-null geometry, and each
' geometry is tested against it through Component_IsovistRay.LineObstacleIntersect. The hit
' closest to the start point wins, and its list index is output. Unsupported geometry types become
' deduplicated warnings. When nothing is hit, the point output is null and the index is -1.
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class Component_ProjectPoint
    Inherits GH_Component
    Sub New()
        MyBase.New("投影点", "Project", "将点投影到一组形状上", "向量", "点")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.ProjectPoint_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{5184B8CB-B71E-4def-A590-CD2C9BC58906}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "要投影的点", GH_ParamAccess.item)
        pManager.AddVectorParameter("方向", "D", "投影方向", GH_ParamAccess.item, -Vector3d.ZAxis)
        pManager.AddGeometryParameter("几何体", "G", "被投影所至的几何体", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "已投影的点", GH_ParamAccess.item)
        pManager.AddIntegerParameter("索引", "I", "已投影到对象的索引", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim point As Point3d = Point3d.Unset
        Dim direction As Vector3d = Vector3d.Unset
        Dim geometry As New List(Of IGH_GeometricGoo)

        '将数据取进结构变量中：
        If Not DA.GetData(0, point) Then Return
        If Not DA.GetData(1, direction) Then Return
        If Not DA.GetDataList(2, geometry) Then Return
        If Not point.IsValid Then Return
        If Not direction.IsValid Then Return
        ' A zero vector cannot be unitized into a direction, so it ends the solve with an error.
        If direction.IsZero Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "投影方向向量不能为零长度") : Return

        '获取有效Geometry的个数和边界
        Dim geoCount As Integer = 0
        Dim geoBox As BoundingBox = BoundingBox.Empty
        ' Nulls are skipped here and in the intersection loop, so they neither enlarge the box nor
        ' produce results.
        For Each geo As IGH_GeometricGoo In geometry
            If geo IsNot Nothing Then
                geoCount += 1
                geoBox.Union(geo.Boundingbox)
            End If
        Next
        If geoCount = 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你必须至少提供一些几何图形")

        '创建一条投影线
        direction.Unitize()
        ' Scaling to 1.1 times the distance to the farthest box corner makes the line reach past
        ' every geometry. With that corner 50 units away, the line is 55 units long.
        Dim corner As Point3d = geoBox.FurthestPoint(point)
        direction *= 1.1 * point.DistanceTo(corner)
        ' This Line overload takes a start point and a span vector, so the line ends at point +
        ' direction.
        Dim projectionLine As New Line(point, direction)

        '计算相交项
        Dim outIndex As Integer = -1
        Dim outDistance As Double = Double.MaxValue
        Dim outPoint As Point3d = point
        Dim errors As New List(Of String)

        For i As Integer = 0 To geometry.Count - 1
            If geometry(i) Is Nothing Then Continue For

            '尝试在点所在的位置测试投影
            Dim intersection As Point3d

            ' The result code picks the handling, and the point in intersection is used only when
            ' the code is Intersection.
            Select Case Component_IsovistRay.LineObstacleIntersect(projectionLine, geometry(i), intersection)
                Case Component_IsovistRay.LineObstacleResult.Intersection
                    Dim dist As Double = point.DistanceTo(intersection)
                    ' Strict less-than keeps the earlier index when two geometries are hit at
                    ' exactly the same distance.
                    If dist < outDistance Then
                        outIndex = i
                        outPoint = intersection
                        outDistance = dist
                    End If
                Case Component_IsovistRay.LineObstacleResult.UnhandledType
                    Dim err As String = String.Format("类型为{0}的几何体不被支持", geometry(i).TypeName)
                    ' Messages are deduplicated, so several obstacles of the same unsupported type
                    ' yield a single warning.
                    If Not errors.Contains(err) Then errors.Add(err)
            End Select
        Next

        For Each e As String In errors
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, e)
        Next

        ' outPoint still equals the input point when nothing was hit, so null is written instead
        ' of an unprojected point.
        If outIndex = -1 Then
            DA.SetData(0, Nothing)
            DA.SetData(1, outIndex)
        Else
            DA.SetData(0, outPoint)
            DA.SetData(1, outIndex)
        End If
    End Sub

End Class
