' Multiplies a vector by a number and reports the resulting length. The factor defaults to 1.0, so
' with only a vector connected the output equals the input.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorMultiply
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Multiply", "VMul", "Perform vector-scalar multiplication.", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "基准向量", GH_ParamAccess.item)
      pManager.AddNumberParameter("系数", "F", "Multiplication factor", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "Multiplied vector", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim vecV As Vector3d = Vector3d.Unset
      ' The NaN starting value fails IsValidDouble unless GetData supplies a real factor.
      Dim dFactor As Double = Double.NaN
      If DA.GetData(0, vecV) AndAlso DA.GetData(1, dFactor) Then
        If vecV.IsValid AndAlso
           Rhino.RhinoMath.IsValidDouble(dFactor) Then
          ' Every component is scaled by the factor. For example, (1,2,2) with F=3 gives (3,6,6)
          ' and a length of 9. A negative factor also reverses the direction, and zero gives the
          ' zero vector.
          Dim vecO As Vector3d = vecV * dFactor
          DA.SetData(0, vecO)
          DA.SetData(1, vecO.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Flagged hidden, so the component does not show on the toolbar.
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorMultiply_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{63FFF845-7C61-4dfb-BA12-44D481B4BF0F}")
      End Get
    End Property

  End Class
End Namespace
