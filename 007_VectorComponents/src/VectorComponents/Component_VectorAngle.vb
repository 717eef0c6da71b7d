' Measures the angle between two vectors, either unsigned in 3D or, when a plane is given, as a
' signed sweep about that plane's normal. SolveInstance reads both vectors, settles exactly equal
' and exactly opposite pairs itself, then hands off to Angle_3D or Angle_2D. Both helpers report
' failure by returning NaN and filling a ByRef error string, which SolveInstance turns into a
' runtime error. The second output is always 2π minus the first.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace VectorComponents
Public Class Component_VectorAngle
  Inherits GH_Component

  Public Sub New()
    MyBase.New("角度", "角度", "计算两向量间的角度。", "向量", "向量")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddVectorParameter("向量A", "A", "第一个向量", GH_ParamAccess.item)
    pManager.AddVectorParameter("向量B", "B", "第二个向量", GH_ParamAccess.item)
    pManager.AddPlaneParameter("平面", "P", "(可选)2D角的所在平面", GH_ParamAccess.item)
    ' With the plane left empty, P keeps Plane.Unset, which fails the later validity test and
    ' selects the 3D path.
    pManager(2).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddNumberParameter("角度", "A", "向量间的角度(弧度)", GH_ParamAccess.item)
    pManager.AddNumberParameter("优角", "R", "向量间的优角(弧度)", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim V1, V2 As Vector3d
    Dim P As Plane
    V1 = Vector3d.Unset
    V2 = Vector3d.Unset
    P = Plane.Unset

    If Not DA.GetData(0, V1) OrElse Not DA.GetData(1, V2) Then Return
    If Not V1.IsValid OrElse Not V2.IsValid Then Return

    ' The comparison is exact, so (1,0,0) and (2,0,0) miss this branch and take the full
    ' computation. Two equal zero vectors also land here and give 0 instead of a zero-length
    ' error.
    If V1 = V2 Then
      DA.SetData(0, 0)
      DA.SetData(1, RhinoMath.TwoPI)

      Return
    ElseIf V1 = -V2 Then
      DA.SetData(0, Math.PI)
      DA.SetData(1, Math.PI)
      Return
    End If

    ' The return value is ignored on purpose: an empty optional input simply leaves P unset.
    DA.GetData(2, P)

    Dim errorString As String = Nothing
    Dim angle As Double = Double.NaN
    If Not P.IsValid Then
      angle = Angle_3D(V1, V2, errorString)
    Else
      angle = Angle_2D(V1, V2, P, errorString)
    End If

    ' NaN is the helpers' failure signal, and errorString has been filled by whichever helper ran.
    If Not RhinoMath.IsValidDouble(angle) Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, errorString)
      Return
    End If

    DA.SetData(0, angle)
    ' For example, an angle of 0.5 gives 2π − 0.5 ≈ 5.783.
    DA.SetData(1, RhinoMath.TwoPI - angle)
  End Sub

  ''' <summary>
  ''' Vector3d is a structure passed ByVal, so Unitize changes only local copies. Unitize returns
  ''' False for zero length. The dot product is clamped to [-1, 1] because rounding can push it just
  ''' outside, and Acos would then return NaN. The result lies in [0, π].
  ''' </summary>
  Public Shared Function Angle_3D(A As Vector3d, B As Vector3d, ByRef str_error As String) As Double
    If Not A.Unitize() Then
      str_error = "第一个向量是零长度的"
      Return Double.NaN
    End If
    If Not B.Unitize() Then
      str_error = "第二个向量是零长度的"
      Return Double.NaN
    End If

    Return Math.Acos(Math.Max(Math.Min(A * B, 1.0), -1.0))
  End Function

  ''' <summary>
  ''' Each vector is offset from the plane origin, snapped to its closest point on the plane, then
  ''' measured back from the origin. This keeps only the in-plane component, which is zero when the
  ''' vector is parallel to the plane normal.
  ''' </summary>
  Public Shared Function Angle_2D(A As Vector3d, B As Vector3d, P As Plane, ByRef str_error As String) As Double
    Dim pa As Point3d = P.Origin + A
    Dim pb As Point3d = P.Origin + B
    pa = P.ClosestPoint(pa)
    pb = P.ClosestPoint(pb)
    Dim projA As Vector3d = pa - P.Origin
    Dim projB As Vector3d = pb - P.Origin
    If Not projA.Unitize Then
      str_error = "第一个向量投影到平面上后是零长度的。"
      Return Double.NaN
    End If
    If Not projB.Unitize Then
      str_error = "第二个向量投影到平面上后是零长度的。"
      Return Double.NaN
    End If

    Dim angle As Double = Math.Acos(Math.Max(Math.Min(projA * projB, 1.0), -1.0))
    ' The 1e-32 tolerance makes these effectively exact tests for 0 and π, where the cross product
    ' below has no usable direction.
    If Math.Abs(angle) < 1.0E-32 Then Return 0.0
    If Math.Abs(angle - Math.PI) < 1.0E-32 Then Return Math.PI
    ' IsParallelTo returns 1 only when the cross product points the same way as the plane normal,
    ' meaning B lies counterclockwise from A. Example in the world XY plane: A=(1,0,0), B=(0,1,0)
    ' gives cross (0,0,1) and π/2. Swapping them gives (0,0,-1) and 3π/2.
    Dim cross As Vector3d = Vector3d.CrossProduct(projA, projB)
    If P.ZAxis.IsParallelTo(cross) = 1 Then Return angle
    Return RhinoMath.TwoPI - angle
  End Function

#Region "Icon & Guid"
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  ' <summary>
  ' Provides an Icon for every component that will be visible in the User Interface.
  ' Icons need to be 24x24 pixels.
  ' </summary>
  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.VectorAngle_24x24
    End Get
  End Property

  ' <summary>
  ' Each component must have a unique Guid to identify it. 
  ' It is vital this Guid doesn't change otherwise old ghx files 
  ' that use the old ID will partially fail during loading.
  ' </summary>
  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{B464FCCB-50E7-41bd-9789-8438DB9BEA9F}")
    End Get
  End Property
#End Region
End Class
End Namespace
