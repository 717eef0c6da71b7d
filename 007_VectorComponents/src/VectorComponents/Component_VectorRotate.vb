' Rotates a vector about an axis by an angle, and accepts the angle in degrees when the angle
' input is set to use degrees. The degrees setting is read once at the start of each solution and
' cached, and every later iteration converts with it. Vector, axis and angle must all be read and
' valid before the rotated vector is written.
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry
Imports Grasshopper
Namespace VectorComponents
  Public Class Component_VectorRotate
    Inherits GH_Component
    ''' <summary>
    ''' Cached copy of the angle input's UseDegrees setting. It is refreshed on iteration 0, so all
    ''' iterations of one solution use the same setting.
    ''' </summary>
    Private m_degrees As Boolean

    Public Sub New()
      MyBase.New("旋转", "VRot", "绕一个轴旋转向量。", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "要旋转的向量", GH_ParamAccess.item)
      pManager.AddVectorParameter("轴", "X", "旋转轴", GH_ParamAccess.item)
      ' AddAngleParameter creates a Param_Number, which is what SolveInstance casts input 2 to
      ' when reading UseDegrees.
      pManager.AddAngleParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "已旋转的向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Iteration 0 runs first in each solution, so m_degrees is set before any angle is converted
      ' below.
      If DA.Iteration = 0 Then
        ' The cast relies on input 2 being the Param_Number created by AddAngleParameter.
        ' Reordering the inputs would break it.
        m_degrees = CType(Params.Input(2), Param_Number).UseDegrees
      End If
      Dim vecA As Vector3d = Vector3d.Unset
      Dim vecB As Vector3d = Vector3d.Unset
      Dim dAngle As Double
      If DA.GetData(0, vecA) AndAlso
         DA.GetData(1, vecB) AndAlso
         DA.GetData(2, dAngle) Then
        If vecA.IsValid AndAlso
           vecB.IsValid AndAlso
           Rhino.RhinoMath.IsValidDouble(dAngle) Then
          ' Rotate expects radians, so a degree value is converted first. For example, 90 becomes
          ' about 1.5708 (π/2).
          If m_degrees Then dAngle = Rhino.RhinoMath.ToRadians(dAngle)
          ' Rotate works in place on vecA, turning it about the direction of vecB.
          vecA.Rotate(dAngle, vecB)
          DA.SetData(0, vecA)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorRotate_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{B6D7BA20-CF74-4191-A756-2216A36E30A7}")
      End Get
    End Property

  End Class
End Namespace
