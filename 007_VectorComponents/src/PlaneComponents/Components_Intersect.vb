' Wraps RhinoCommon's plane intersection routines as two Grasshopper components. One solves two
' planes for their line of intersection, and the other solves three planes for a point plus the
' three pairwise lines. Each component declares its inputs and outputs at registration. Then, for
' every set of item inputs Grasshopper passes to SolveInstance, it reads the planes and gives up
' if any is missing or invalid. It writes only those results whose intersection call reports
' success.
Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace PlaneComponents

  Public Class Component_PlanePlaneIntersect
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面|平面", "PPX", "解算两平面的相交结果", "相交", "数学的")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddPlaneParameter("平面A", "A", "第一个平面", GH_ParamAccess.item)
      pManager.AddPlaneParameter("平面B", "B", "第二个平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddLineParameter("直线", "L", "相交直线", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim P1 As Plane = Plane.Unset
      Dim P2 As Plane = Plane.Unset
      ' Grasshopper returns False here when the input holds no data; returning early leaves every
      ' output empty for this iteration.
      If Not (iData.GetData(0, P1)) Then Return
      If Not (iData.GetData(1, P2)) Then Return
      If Not (P1.IsValid) Then Return
      If Not (P2.IsValid) Then Return

      Dim lnX As Line = Line.Unset
      ' PlanePlane returns False when the planes are parallel or coincident, since no single line
      ' exists then; in that case the output is simply left unassigned.
      If Intersection.PlanePlane(P1, P2, lnX) Then iData.SetData(0, lnX)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PlanePlaneIntersection_24x24
      End Get
    End Property

    ''' <summary>
    ''' Grasshopper uses this GUID to identify the component in saved definitions, so it must stay
    ''' unchanged once files exist.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{290CF9C4-0711-4704-851E-4C99E3343AC5}")
      End Get
    End Property
  End Class

  Public Class Component_3PlaneIntersect
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Sub New()
      MyBase.New("平面|平面|平面", "3PX", "解算三个平面的相交结果", "相交", "数学的")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddPlaneParameter("平面A", "A", "第一个平面", GH_ParamAccess.item)
      pManager.AddPlaneParameter("平面B", "B", "第二个平面", GH_ParamAccess.item)
      pManager.AddPlaneParameter("平面C", "C", "第三个平面", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddPointParameter("点", "Pt", "交点", GH_ParamAccess.item)
      pManager.AddLineParameter("直线AB", "AB", "A和B的交线", GH_ParamAccess.item)
      pManager.AddLineParameter("直线AC", "AC", "A和C的交线", GH_ParamAccess.item)
      pManager.AddLineParameter("直线BC", "BC", "B和C的交线", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim PlnA As Plane = Plane.Unset
      Dim PlnB As Plane = Plane.Unset
      Dim PlnC As Plane = Plane.Unset

      If Not (DA.GetData(0, PlnA)) Then Return
      If Not (DA.GetData(1, PlnB)) Then Return
      If Not (DA.GetData(2, PlnC)) Then Return
      If Not (PlnA.IsValid) Then Return
      If Not (PlnB.IsValid) Then Return
      If Not (PlnC.IsValid) Then Return

      ' One Line variable serves all three pairs: each successful call overwrites it before
      ' SetData, and the contents after a failed call are never output.
      Dim lnX As Line = Line.Unset
      If (Intersection.PlanePlane(PlnA, PlnB, lnX)) Then DA.SetData(1, lnX)
      If (Intersection.PlanePlane(PlnA, PlnC, lnX)) Then DA.SetData(2, lnX)
      If (Intersection.PlanePlane(PlnB, PlnC, lnX)) Then DA.SetData(3, lnX)

      Dim ptX As Point3d = Point3d.Unset
      ' The point goes to output 0 even though the lines are solved first. No single point exists
      ' when, for example, two of the planes are parallel; the pairwise lines that did succeed are
      ' still output.
      If (Intersection.PlanePlanePlane(PlnA, PlnB, PlnC, ptX)) Then DA.SetData(0, ptX)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.TriplePlaneIntersection_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{F1EA5A4B-1A4F-4cf4-AD94-1ECFB9302B6E}")
      End Get
    End Property

  End Class

End Namespace
