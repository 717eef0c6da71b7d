' Casts lines of sight against obstacles for isovist sampling through four Grasshopper components.
' Two cast an even fan of rays around a plane origin and two cast a single ray. Each pair has a
' hidden obsolete variant limited to curve obstacles and a current variant that accepts general
' geometry. Every ray starts at the full radius and is shortened whenever it meets an obstacle, so
' later obstacles are tested only against the remaining segment. The final end point, its distance
' and a hit flag or obstacle index form the output. The current variants share
' Component_IsovistRay.LineObstacleIntersect and its LineObstacleResult codes.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

''' <summary>
''' Marked obsolete and given hidden exposure, so it stays off the toolbar while its GUID still
''' identifies it in existing documents.
''' </summary>
<Obsolete>
Public Class Component_Isovist_OBSOLETE
    Inherits GH_Component

    Sub New()
        MyBase.New("等视域", "IVist", "计算一个位置的等视域采样", "相交", "数学的")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.Isovist_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{C08AC8F7-CF90-4cdb-9862-2BA66B8408EF}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "采样平面和原点", GH_ParamAccess.item)
        pManager.AddIntegerParameter("总数", "N", "样本数", GH_ParamAccess.item, 10)
        pManager.AddNumberParameter("半径", "R", "样本半径", GH_ParamAccess.item, 100.0)
        pManager.AddCurveParameter("障碍物", "O", "障碍轮廓线", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "样本射线与障碍物的交点", GH_ParamAccess.list)
        pManager.AddNumberParameter("距离", "D", "交点距离列表", GH_ParamAccess.list)
        pManager.AddBooleanParameter("击中", "H", "射线|障碍击中标志的列表", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim sensorPlane As Plane = Plane.Unset
        Dim sampleCount As Integer = 0
        Dim radius As Double = 0.0
        Dim obstacleCurves As New List(Of Curve)

        If Not DA.GetData(0, sensorPlane) Then Return
        If Not DA.GetData(1, sampleCount) Then Return
        If Not DA.GetData(2, radius) Then Return
        If Not DA.GetDataList(3, obstacleCurves) Then Return

        '验证
        If Not sensorPlane.IsValid Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "采样平面无效。")
            Return
        End If

        ' The count is later used as a divisor in the angle formula, so zero or negative counts
        ' are rejected first.
        If sampleCount <= 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本数必须大于0")
            Return
        End If

        If radius <= 0.0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本半径必须大于0")
            Return
        End If

        '移除无效曲线
        For outIndex As Integer = obstacleCurves.Count - 1 To 0 Step -1
            ' Walking backwards lets RemoveAt drop null curves without shifting indices that are
            ' still to be visited.
            If obstacleCurves(outIndex) Is Nothing Then
                obstacleCurves.RemoveAt(outIndex)
            End If
        Next

        Dim tol As Double = GH_Component.DocumentTolerance()
        Dim resultIntersectionPoint As New List(Of Point3d)
        Dim resultDistance As New List(Of Double)
        Dim resultHitTestFlag As New List(Of Boolean)


        '样本射线组成的逐个扇形楔形
        For sampleIndex As Integer = 0 To sampleCount - 1
            ' Angles are spaced evenly over a full turn, and sampleIndex/sampleCount is floating
            ' division. With N=4 the rays point at 0, 90, 180 and 270 degrees in plane
            ' coordinates, and 360 is never reached, so no ray repeats the first.
            Dim sampleDeg As Double = Math.PI * 2 * (sampleIndex / sampleCount)
            Dim loc_cos As Double = radius * Math.Cos(sampleDeg)
            Dim loc_sin As Double = radius * Math.Sin(sampleDeg)

            ' PointAt places the radius-scaled cosine and sine along the plane's X and Y axes, so
            ' each ray lies in the plane and ends exactly one radius from its origin.
            Dim ptOnCircle As Point3d = sensorPlane.PointAt(loc_cos, loc_sin)


            Dim sampleRay As New Line(sensorPlane.Origin, ptOnCircle)

            'test相交
            Dim closetIntersectionPoint As Point3d = ptOnCircle
            Dim isHit As Boolean = False

            ' Each curve is tested against a new LineCurve built from the current, possibly
            ' shortened ray, so a curve lying beyond an earlier hit cannot register. With no hit,
            ' the point stays on the circle and its distance equals the radius.
            For Each obsCrv As Curve In obstacleCurves
                Dim sampleRayCurve As New LineCurve(sampleRay)
                ' In RhinoCommon's CurveCurve, the third argument is the point tolerance and the
                ' fourth, set here to twice the document tolerance, is the overlap tolerance.
                Dim resInters As CurveIntersections = Intersection.CurveCurve(sampleRayCurve, obsCrv, tol, 2.0 * tol)
                If resInters IsNot Nothing AndAlso resInters.Count <> 0 Then
                    ' Only the first entry of the intersection list is used. Its ParameterA is
                    ' measured on the ray curve, so PointAt returns the location on the ray.
                    closetIntersectionPoint = sampleRayCurve.PointAt(resInters(0).ParameterA)
                    isHit = True
                    sampleRay.To = closetIntersectionPoint
                End If
            Next

            resultIntersectionPoint.Add(closetIntersectionPoint)
            ' Distance is measured from the plane origin, so for a hit it is the length of the
            ' shortened ray.
            resultDistance.Add(sensorPlane.Origin.DistanceTo(closetIntersectionPoint))
            resultHitTestFlag.Add(isHit)
        Next

        '设置输出
        DA.SetDataList(0, resultIntersectionPoint)
        DA.SetDataList(1, resultDistance)
        DA.SetDataList(2, resultHitTestFlag)
    End Sub

End Class



''' <summary>
''' The current fan-of-rays variant. Obstacles can be any geometry handled by LineObstacleIntersect,
''' and instead of a hit flag each ray reports the index of the obstacle that last shortened it.
''' </summary>
Public Class Component_Isovist
    Inherits GH_Component

    Sub New()
        MyBase.New("等视域", "IVist", "计算一个位置的等视域采样", "相交", "数学的")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.Isovist_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{CAB92254-1C79-4e5a-9972-0A4412B35C88}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("平面", "P", "采样平面和原点", GH_ParamAccess.item)
        pManager.AddIntegerParameter("总数", "N", "样本数", GH_ParamAccess.item, 10)
        pManager.AddNumberParameter("半径", "R", "样本半径", GH_ParamAccess.item, 100.0)
        pManager.AddGeometryParameter("障碍物", "O", "障碍轮廓线", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "样本射线与障碍物的交点", GH_ParamAccess.list)
        pManager.AddNumberParameter("距离", "D", "交点距离列表", GH_ParamAccess.list)
        pManager.AddIntegerParameter("索引", "I", "每个击中的障碍物索引列表，-1为无障碍物被击中", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim sensorPlane As Plane = Plane.Unset
        Dim sampleCount As Integer = 0
        Dim radius As Double = 0.0
        Dim obstacles As New List(Of IGH_GeometricGoo)

        If Not DA.GetData(0, sensorPlane) Then Return
        If Not DA.GetData(1, sampleCount) Then Return
        If Not DA.GetData(2, radius) Then Return
        If Not DA.GetDataList(3, obstacles) Then Return

        '验证
        If Not sensorPlane.IsValid Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "采样平面无效。")
            Return
        End If

        If sampleCount <= 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本数必须大于0")
            Return
        End If

        If radius <= 0.0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本半径必须大于0")
            Return
        End If

        Dim tol As Double = GH_Component.DocumentTolerance()
        Dim resultIntersectionPoint As New List(Of Point3d)
        Dim resultDistance As New List(Of Double)
        Dim resultHitTestTarget As New List(Of Integer)


        '样本射线：圆上的统一性样本分布
        For sampleIndex As Integer = 0 To sampleCount - 1
            ' Same even angular spacing as the curve-only variant, so N=8 gives 45-degree steps
            ' starting on the plane's X axis.
            Dim sampleDeg As Double = Math.PI * 2 * (sampleIndex / sampleCount)
            Dim loc_cos As Double = radius * Math.Cos(sampleDeg)
            Dim loc_sin As Double = radius * Math.Sin(sampleDeg)

            Dim ptOnCircle As Point3d = sensorPlane.PointAt(loc_cos, loc_sin)


            Dim sampleRay As New Line(sensorPlane.Origin, ptOnCircle)

            'test相交
            Dim obsIndex As Integer = -1

            ' Obstacles are tested in list order against the shrinking ray. obsIndex ends as the
            ' last obstacle that shortened the ray, or stays -1 with the end left on the circle.
            For i As Integer = 0 To obstacles.Count - 1
                Dim obs As IGH_GeometricGoo = obstacles(i)
                ' res is preset to the current end, so it holds a defined value before the call.
                Dim res As Point3d = sampleRay.To

                Select Case Component_IsovistRay.LineObstacleIntersect(sampleRay, obs, res)
                    Case Component_IsovistRay.LineObstacleResult.NullObstacle
                        Continue For
                    Case Component_IsovistRay.LineObstacleResult.UnhandledType
                        ' The unsupported obstacle is replaced by Nothing in the list, so later
                        ' samples pass Nothing in its place. The message reports its input index.
                        obstacles(i) = Nothing
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("索引为{0}处的障碍属于未知类型。", i))
                        Continue For
                    Case Component_IsovistRay.LineObstacleResult.NoResult
                        Continue For
                    Case Component_IsovistRay.LineObstacleResult.Intersection
                        ' Moving the end to the hit means later obstacles register only if they
                        ' cross the shorter segment.
                        sampleRay.[To] = res
                        obsIndex = i
                    Case Else
                        Continue For
                End Select

            Next

            ' The three outputs stay parallel, with one point, distance and index per sample in
            ' angle order.
            resultIntersectionPoint.Add(sampleRay.To)
            resultDistance.Add(sensorPlane.Origin.DistanceTo(sampleRay.To))
            resultHitTestTarget.Add(obsIndex)
        Next

        '设置分支参数
        DA.SetDataList(0, resultIntersectionPoint)
        DA.SetDataList(1, resultDistance)
        DA.SetDataList(2, resultHitTestTarget)
    End Sub

End Class


''' <summary>
''' Obsolete single-ray variant with curve obstacles and a Boolean hit flag, kept hidden from the
''' toolbar.
''' </summary>
<Obsolete>
Public Class Component_IsovistRay_OBSOLETE
    Inherits GH_Component

    Sub New()
        MyBase.New("等视域射线", "IVRay", "计算一个位置的单个等视域样本", "相交", "数学的")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.IsovistSample_24x24
        End Get
    End Property


    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{769F5B35-1780-4823-B593-118ECC3560E0}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddLineParameter("样本", "S", "采样射线", GH_ParamAccess.item)
        pManager.AddNumberParameter("半径", "R", "样本半径", GH_ParamAccess.item, 100.0)
        pManager.AddCurveParameter("障碍物", "O", "障碍轮廓线", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "样本射线与障碍物的交点", GH_ParamAccess.item)
        pManager.AddNumberParameter("距离", "D", "从射线起始处到交点的距离", GH_ParamAccess.item)
        pManager.AddBooleanParameter("Hit", "H", "Hit flag indicating whether the ray hit any of the obstacles", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim sampleLine As Line = Line.Unset
        Dim radius As Double = 0.0
        Dim obstacleCurves As New List(Of Curve)

        If Not DA.GetData(0, sampleLine) Then Return
        If Not DA.GetData(1, radius) Then Return
        If Not DA.GetDataList(2, obstacleCurves) Then Return

        '验证
        If Not sampleLine.IsValid Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "采样射线无效")
            Return
        End If

        If radius <= 0.0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本半径必须大于0")
            Return
        End If

        '移除无效曲线
        For outIndex As Integer = obstacleCurves.Count - 1 To 0 Step -1
            If obstacleCurves(outIndex) Is Nothing Then
                obstacleCurves.RemoveAt(outIndex)
            End If
        Next

        Dim tol As Double = GH_Component.DocumentTolerance()

        ' Only the start and direction of the input line are used, and the line is rebuilt to
        ' exactly the radius. From (0,0,0) toward (2,0,0) with radius 100, the ray ends at
        ' (100,0,0).
        sampleLine = New Line(sampleLine.From, sampleLine.From + radius * sampleLine.UnitTangent)

        '伸长的射线并test相交
        Dim closetIntersectionPoint As Point3d = sampleLine.[To]
        Dim isHit As Boolean = False

        ' As in the fan version, each curve is tested against a new LineCurve of the ray already
        ' shortened by earlier hits.
        For Each obsCrv As Curve In obstacleCurves
            Dim sampleRayCurve As New LineCurve(sampleLine)
            Dim resInters As CurveIntersections = Intersection.CurveCurve(sampleRayCurve, obsCrv, tol, 2.0 * tol)
            If resInters IsNot Nothing AndAlso resInters.Count <> 0 Then
                closetIntersectionPoint = sampleRayCurve.PointAt(resInters(0).ParameterA)
                isHit = True
                sampleLine.[To] = closetIntersectionPoint
            End If
        Next

        DA.SetData(0, closetIntersectionPoint)
        ' The length of the shortened line equals the distance from its start to the reported
        ' point, or the radius when nothing was hit.
        DA.SetData(1, sampleLine.Length)
        DA.SetData(2, isHit)
    End Sub


End Class


Partial Public Class Component_IsovistRay
    Inherits GH_Component

    ''' <summary>
    ''' Current single-ray component. Its class also holds the LineObstacleResult codes and the
    ''' LineObstacleIntersect routine that the fan and projection components call.
    ''' </summary>
    Sub New()
        MyBase.New("等视域射线", "IVRay", "计算一个位置的单个等视域样本", "相交", "数学的")
    End Sub

    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
        Get
            Return My.Resources.IsovistSample_24x24
        End Get
    End Property


    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{93D0DCBC-6207-4745-AAF7-FE57A880F959}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddLineParameter("样本", "S", "采样射线", GH_ParamAccess.item)
        pManager.AddNumberParameter("半径", "R", "样本半径", GH_ParamAccess.item, 100.0)
        pManager.AddGeometryParameter("障碍物", "O", "障碍轮廓线(允许曲线、平面、网格和breps)", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("点", "P", "样本射线与障碍物的交点", GH_ParamAccess.item)
        pManager.AddNumberParameter("距离", "D", "从射线起始处到交点的距离", GH_ParamAccess.item)
        pManager.AddIntegerParameter("索引", "I", "击中的障碍索引，若无障碍物被击中，则为-1", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim sampleLine As Line = Line.Unset
        Dim radius As Double = 0.0
        Dim obstacles As New List(Of IGH_GeometricGoo)

        If Not DA.GetData(0, sampleLine) Then Return
        If Not DA.GetData(1, radius) Then Return
        If Not DA.GetDataList(2, obstacles) Then Return

        '验证
        If Not sampleLine.IsValid Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "采样射线无效")
            Return
        End If

        If radius <= 0.0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "样本半径必须大于0")
            Return
        End If

        ' Rebuilt to exactly the radius along the input direction, so only the start point and
        ' direction of the input line matter.
        sampleLine = New Line(sampleLine.From, sampleLine.From + radius * sampleLine.UnitTangent)

        '伸长的射线并test相交
        Dim obsIndex As Integer = -1

        ' obsIndex ends as the last obstacle in list order that shortened the ray, or -1 if none
        ' did.
        For i As Integer = 0 To obstacles.Count - 1
            Dim obs As IGH_GeometricGoo = obstacles(i)
            Dim res As Point3d = sampleLine.To

            Select Case Component_IsovistRay.LineObstacleIntersect(sampleLine, obs, res)
                Case Component_IsovistRay.LineObstacleResult.NullObstacle
                    Continue For
                Case Component_IsovistRay.LineObstacleResult.UnhandledType
                    ' Only the local list entry is nulled, and the message gives the obstacle's
                    ' input index.
                    obstacles(i) = Nothing
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("索引为{0}处的障碍属于未知类型。", i))
                    Continue For
                Case Component_IsovistRay.LineObstacleResult.NoResult
                    Continue For
                Case Component_IsovistRay.LineObstacleResult.Intersection
                    sampleLine.To = res
                    obsIndex = i
                Case Else
                    Continue For
            End Select

        Next

        ' Outputs the possibly shortened end point, so the length below is the distance from the
        ' start to that point.
        DA.SetData(0, sampleLine.[To])
        DA.SetData(1, sampleLine.Length)
        DA.SetData(2, obsIndex)
    End Sub

    ''' <summary>
    ''' Outcome codes for a line-obstacle test. Callers use the filled-in point only on
    ''' Intersection, skip NullObstacle and NoResult, and report UnhandledType as unsupported
    ''' geometry.
    ''' </summary>
    Public Enum LineObstacleResult
        NullObstacle
        UnhandledType
        Intersection
        NoResult
    End Enum


End Class
