' Collects the Grasshopper components that build, edit, split up, fit and project onto RhinoCommon
' planes. Every class follows the same shape: a constructor naming the component and its panel,
' then registration of inputs and outputs, then SolveInstance. SolveInstance reads each input and
' returns with nothing written if data is missing or invalid. Otherwise it hands the values to a
' Plane constructor, property or method and writes the result. Where the geometry leaves a plane's
' orientation undefined, some components add runtime error or warning messages. No state is shared
' between components or between solutions.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Collections
Imports System.Linq
Imports System.Collections.Generic

Namespace PlaneComponents
  Public Class Component_DeconstructPlane
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Sub New()
      MyBase.New("解构平面", "DePlane", "将平面解构成它的组成部分。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      ' Defaulting to WorldXY lets the component solve with nothing connected, giving origin
      ' (0,0,0) and the three world axes.
      pManager.AddPlaneParameter("平面", "P", "要解构的平面", GH_ParamAccess.item, Plane.WorldXY)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("原点", "O", "原点", GH_ParamAccess.item)
      pManager.AddVectorParameter("X-轴", "X", "X-轴向量", GH_ParamAccess.item)
      pManager.AddVectorParameter("Y-轴", "Y", "Y-轴向量", GH_ParamAccess.item)
      pManager.AddVectorParameter("Z-轴", "Z", "Z-轴向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim pl As Plane = Plane.Unset
      If Not (DA.GetData(0, pl)) Then Return
      If Not (pl.IsValid) Then Return

      DA.SetData(0, pl.Origin)
      DA.SetData(1, pl.XAxis)
      DA.SetData(2, pl.YAxis)
      DA.SetData(3, pl.ZAxis)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneComponents_24x24
      End Get
    End Property

    ''' <summary>
    ''' Grasshopper uses this GUID to identify the component in saved definitions, so it must stay
    ''' unchanged once files exist.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{3CD2949B-4EA8-4ffb-A70C-5C380F9F46EA}")
      End Get
    End Property
  End Class

  Public Class Component_ConstructPlane
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Sub New()
      MyBase.New("构造平面", "Pl", "从原点和{x}、{y}轴构造平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      ' The three defaults describe WorldXY, so an unconnected component outputs that plane.
      pManager.AddPointParameter("原点", "O", "平面的原点", GH_ParamAccess.item, Point3d.Origin)
      pManager.AddVectorParameter("X-轴", "X", "平面的X轴向。", GH_ParamAccess.item, Vector3d.XAxis)
      pManager.AddVectorParameter("Y-轴", "Y", "平面的Y轴向。", GH_ParamAccess.item, Vector3d.YAxis)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "已构造的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim Pt As Point3d = Point3d.Unset
      Dim vecX As Vector3d = Vector3d.Unset
      Dim vecY As Vector3d = Vector3d.Unset

      If Not (DA.GetData(0, Pt)) Then Return
      If Not (DA.GetData(1, vecX)) Then Return
      If Not (DA.GetData(2, vecY)) Then Return

      If Not (Pt.IsValid) Then Return
      If Not (vecX.IsValid) Then Return
      If Not (vecY.IsValid) Then Return

      ' This constructor takes the origin and two directions lying in the plane and derives the
      ' unit axes from them. X and Y therefore need not be unit length or exactly perpendicular,
      ' and the Z axis follows from the two.
      DA.SetData(0, New Plane(Pt, vecX, vecY))
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneXY_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{BC3E379E-7206-4e7b-B63A-FF61F4B38A3E}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneOrigin
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' The flags are combined bitwise: secondary places the component in the second group, and
        ' obscure is added on top of it.
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面原点", "Pl Origin", "更改平面的原点", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPlaneParameter("基准", "B", "基准平面", GH_ParamAccess.item)
      pManager.AddPointParameter("原点", "O", "平面的新原点", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "定义的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim Pl As Plane = Plane.Unset
      Dim Ot As Point3d = Point3d.Unset

      If Not (DA.GetData(0, Pl)) Then Return
      If Not (DA.GetData(1, Ot)) Then Return

      If Not (Pl.IsValid) Then Return
      If Not (Ot.IsValid) Then Return

      ' Plane is a structure, so assigning Origin changes only this local copy. The input axes are
      ' kept and only the origin moves: WorldXY with O=(5,0,2) yields a plane at (5,0,2) still
      ' parallel to world XY.
      Pl.Origin = Ot
      DA.SetData(0, Pl)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneOrigin_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{75EEC078-A905-47a1-B0D2-0934182B1E3D}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneOffset
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面偏移", "Pl Offset", "偏移平面，", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddPlaneParameter("基准面", "P", "偏移的基准面", GH_ParamAccess.item, Plane.WorldXY)
      pManager.AddNumberParameter("偏移", "O", "偏移距离(顺着基准面的Z轴)", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "已偏移平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim Pl As Plane = Plane.Unset
      Dim Df As Double = Double.NaN

      If Not (DA.GetData(0, Pl)) Then Return
      If Not (DA.GetData(1, Df)) Then Return

      If Not (Pl.IsValid) Then Return
      ' IsValidDouble rejects NaN, infinities and Rhino's unset value, so only a real number moves
      ' the origin.
      If Not (RhinoMath.IsValidDouble(Df)) Then Return

      ' Moves the origin along the plane's own Z axis, scaled by the distance, while the axes stay
      ' unchanged. With origin (1,2,0), Z axis (0,0,1) and Df = -3, the new origin is (1,2,-3);
      ' with the defaults (WorldXY, 1.0) it is (0,0,1).
      Pl.Origin = Pl.Origin + (Pl.ZAxis * Df)
      DA.SetData(0, Pl)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneOffset_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{3A0C7BDA-3D22-4588-8BAB-03F57A52A6EA}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneNormal
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面法向", "Pl", "创建垂直于向量的平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("原点", "O", "平面的原点", GH_ParamAccess.item, Point3d.Origin)
      pManager.AddVectorParameter("Z-轴", "Z", "平面的z轴向", GH_ParamAccess.item, Vector3d.ZAxis)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "P", "定义的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim Origin As Point3d = Point3d.Unset
      Dim direction As Vector3d = Vector3d.Unset

      If Not (DA.GetData(0, Origin)) Then Return
      If Not (DA.GetData(1, direction)) Then Return

      If Not (Origin.IsValid) Then Return
      If Not (direction.IsValid) Then Return

      ' This constructor treats the vector as the normal and picks X and Y axes perpendicular to
      ' it itself; no input controls their rotation about Z.
      DA.SetData(0, New Plane(Origin, direction))
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneZ_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CFB6B17F-CA82-4f5d-B604-D4F69F569DE3}")
      End Get
    End Property
  End Class

  Public Class Component_Plane3Pt
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面3点", "Pl 3Pt", "通过三点创建平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点A", "A", "原点", GH_ParamAccess.item)
      pManager.AddPointParameter("点B", "B", "X-项点", GH_ParamAccess.item)
      pManager.AddPointParameter("点C", "C", "定向点", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "定义的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim pt1 As Point3d = Point3d.Unset
      Dim pt2 As Point3d = Point3d.Unset
      Dim pt3 As Point3d = Point3d.Unset

      If Not (DA.GetData(0, pt1)) Then Return
      If Not (DA.GetData(1, pt2)) Then Return
      If Not (DA.GetData(2, pt3)) Then Return

      If Not (pt1.IsValid) Then Return
      If Not (pt2.IsValid) Then Return
      If Not (pt3.IsValid) Then Return

      ' The first point becomes the origin, the X axis points from it toward the second point, and
      ' the third point chooses which side the Y axis faces. For A=(0,0,0), B=(2,0,0), C=(1,3,0)
      ' the result has X (1,0,0), Y (0,1,0) and Z (0,0,1).
      DA.SetData(0, New Plane(pt1, pt2, pt3))
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Plane3Pt_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C98A6015-7A2F-423c-BC66-BDC505249B45}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneFitPoints
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面拟合", "PlFit", "通过一组点拟合平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "P", "用于拟合的点", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "定义的平面", GH_ParamAccess.item)
      pManager.AddNumberParameter("偏差", "dx", "点与平面之间的最大偏差", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ghPt As New List(Of GH_Point)
      ' List access means SolveInstance runs once per list, so all the points of a list are fitted
      ' together.
      If Not (DA.GetDataList(0, ghPt)) Then Return
      If ghPt.Count = 0 Then Return

      '换到RhinoCommon
      Dim RcPt As New Rhino.Collections.Point3dList(ghPt.Count)
      For i As Integer = 0 To ghPt.Count - 1
        ' Null entries and invalid points are dropped, and only the values of the rest are copied.
        ' The RhinoCommon list can therefore be shorter than the input.
        If ghPt(i) IsNot Nothing AndAlso ghPt(i).IsValid Then RcPt.Add(ghPt(i).Value)
      Next

      ' Counts the surviving points. Zero is an error; one yields a plane through that point
      ' parallel to world XY, with no deviation output; two or more go to the fit.
      If RcPt.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的点不足")
      ElseIf RcPt.Count = 1 Then
        DA.SetData(0, New Plane(RcPt(0), Vector3d.XAxis, Vector3d.YAxis))
      Else
        Dim dx As Double
        Dim PlaneFit As Plane
        ' The fit's result is compared by its numeric value: 1 adds a warning, -1 adds an error,
        ' and any other value adds no message. PlaneFit and dx are filled through ByRef arguments.
        Select Case Plane.FitPlaneToPoints(RcPt, PlaneFit, dx)
          Case 1
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "平面拟合是无结果的")
          Case -1
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "平面无法被拟合")
        End Select
        ' Both outputs are written whatever code came back. The deviation is rounded to 9
        ' decimals, so 0.0123456789012 is output as 0.012345679.
        DA.SetData(0, PlaneFit)
        DA.SetData(1, Math.Round(dx, 9))
      End If
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneFit_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{33BFC73C-19B2-480b-81E6-F3523A012EA6}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneLinePoint
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("直线+点", "LnPt", "从点和直线创建平面。", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddLineParameter("直线", "L", "直线约束。平面原点将位于直线起点。平面x轴将平行于直线方向", GH_ParamAccess.item)
      pManager.AddPointParameter("点", "P", "平面上的点。点不能与直线共线。", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "定义的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ln As Line = Line.Unset
      Dim pt As Point3d = Point3d.Unset

      If Not (DA.GetData(0, ln)) Then Return
      If Not (DA.GetData(1, pt)) Then Return

      If Not (ln.IsValid) Then Return
      If Not (pt.IsValid) Then Return

      ' The 1.0E-32 bound is so small that effectively only a zero-length line is stopped here;
      ' without a direction the X axis would be undefined.
      If ln.Length < 1.0E-32 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "线长接近零，平面方向不明确。")
        Return
      End If

      ' Passing False measures to the infinite line, not just the segment, so a point on the
      ' line's extension also counts. For a line from (0,0,0) to (1,0,0), the point (5,0,0) has
      ' distance 0 and is rejected, since it would leave the Y axis undefined.
      If (ln.DistanceTo(pt, False)) < 1.0E-32 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "直线和点共线，平面方向不明确。")
        Return
      End If

      ' The origin goes at the line start and the X axis points toward the line end. The point
      ' only fixes which side of the line the Y axis faces, so it need not lie perpendicular to
      ' the line.
      DA.SetData(0, New Plane(ln.From, ln.To, pt))
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneLinePoint_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CCC3F2FF-C9F6-45f8-AA30-8A924A9BDA36}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneLineLine
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Sub New()
      MyBase.New("直线+直线", "LnLn", "从两条直线段创建平面", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddLineParameter("直线A", "A", "第一个直线约束。平面原点将位于直线起点。", GH_ParamAccess.item)
      pManager.AddLineParameter("直线B", "B", "第二个直线约束。直线B应与直线A共面且不平行。", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("平面", "Pl", "定义的平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim LnA As Line = Line.Unset
      Dim LnB As Line = Line.Unset

      If Not (DA.GetData(0, LnA)) Then Return
      If Not (DA.GetData(1, LnB)) Then Return

      If Not (LnA.IsValid) Then Return
      If Not (LnB.IsValid) Then Return

      ' Both lines need a direction, because the plane is spanned by the two direction vectors.
      If LnA.Length < 1.0E-32 OrElse LnB.Length < 1.0E-32 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "线长接近零，平面方向不明确。")
        Return
      End If

      ' The lines count as collinear only when both ends of B lie on A's infinite extension. A B
      ' that touches A at just one end passes here and is left to the parallel check below.
      If LnA.DistanceTo(LnB.From, False) < 1.0E-32 AndAlso LnA.DistanceTo(LnB.To, False) < 1.0E-32 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "两直线共线，平面方向不明确。")
        Return
      End If

      ' Only B's direction is used, not its position: the plane passes through A's start and is
      ' spanned by the two directions. Parallel directions give an invalid plane. For example, A
      ' from (0,0,0) to (1,0,0) and B from (0,1,0) to (2,1,0) pass the collinear test (distance 1)
      ' but fail here.
      Dim PlaneAB As New Plane(LnA.From, LnA.Direction, LnB.Direction)
      If Not (PlaneAB.IsValid) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "两直线平行，平面方向不明确。")
        Return
      End If
      DA.SetData(0, PlaneAB)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneLineLine_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D788AD7F-6D68-4106-8B2F-9E55E6E107C0}")
      End Get
    End Property
  End Class

  Public Class Component_PlaneClosestPoint
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面最相近点", "CP", "查找平面上的最相近点", "向量", "平面")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddPointParameter("点", "S", "采样点", GH_ParamAccess.item)
      pManager.AddPlaneParameter("平面", "P", "投影平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("点", "P", "已投影的点", GH_ParamAccess.item)
      pManager.AddPointParameter("UV点", "uv", "已投影点的{uv}坐标", GH_ParamAccess.item)
      pManager.AddNumberParameter("距离", "D", "点与平面之间的带符号距离", GH_ParamAccess.item)
      ' Hiding output 1 keeps the {uv} values out of the viewport preview; they are plane
      ' coordinates packed into a point, not model positions.
      pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim spt As Point3d = Point3d.Unset
      Dim pl As Plane = Plane.Unset

      If Not (DA.GetData(0, spt)) Then Return
      If Not (DA.GetData(1, pl)) Then Return

      If Not (spt.IsValid) Then Return
      If Not (pl.IsValid) Then Return

      Dim u, v As Double
      ' ClosestParameter writes the projected point's coordinates along the plane's X and Y axes
      ' into u and v. A False result stops the solution with an error and no outputs.
      If Not (pl.ClosestParameter(spt, u, v)) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "点投影失败。")
        Return
      End If

      ' PointAt rebuilds the model-space point from u and v, and the same pair is packed into a
      ' point with Z 0 for output 1. With WorldXY and sample (3,4,5), u=3 and v=4, the projection
      ' is (3,4,0) and the distance is 5. Against a plane at (0,0,6) with Z (0,0,1), the distance
      ' is -1, negative because the point lies on the side opposite the Z axis.
      DA.SetData(0, pl.PointAt(u, v))
      DA.SetData(1, New Point3d(u, v, 0))
      DA.SetData(2, pl.DistanceTo(spt))
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlaneClosestPoint_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{B075C065-EFDA-4c9f-9CC9-288362B1B4B9}")
      End Get
    End Property

    ''' <summary>
    ''' Extra search terms, so the component can also be found by these words.
    ''' </summary>
    Public Overrides ReadOnly Property Keywords As System.Collections.Generic.IEnumerable(Of String)
      Get
        Return New String() {"CP", "Nearest"}
      End Get
    End Property
  End Class
End Namespace
