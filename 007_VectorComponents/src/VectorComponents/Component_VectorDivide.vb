' Divides a vector by a number and reports the resulting length. Factors whose size is below 1e-12
' are treated as zero: the component raises an error message and writes no outputs. Otherwise it
' multiplies by the reciprocal of the factor.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorDivide
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Divide", "VDiv", "Perform vector-scalar division.", "向量", "向量")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "基准向量", GH_ParamAccess.item)
      ' This input has no default value, unlike the multiplication factor, so the divisor must be
      ' supplied for a result.
      pManager.AddNumberParameter("系数", "F", "Denominator", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "Divided vector", GH_ParamAccess.item)
      pManager.AddNumberParameter("长度", "L", "向量长度", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim vecV As Vector3d = Vector3d.Unset
      Dim dFactor As Double = Double.NaN
      If DA.GetData(0, vecV) AndAlso DA.GetData(1, dFactor) Then
        If vecV.IsValid AndAlso
           Rhino.RhinoMath.IsValidDouble(dFactor) Then
          ' Math.Abs catches tiny negative factors too, so -1e-13 is refused the same way as
          ' +1e-13.
          If Math.Abs(dFactor) < 1.0e-12 Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Cannot divide by zero")
            ' Leaving here keeps both outputs empty for this iteration. The error message marks
            ' the component in the canvas.
            Exit Sub
          End If
          ' Taking one reciprocal and multiplying the vector by it gives the same result as
          ' dividing each component.
          Dim dInv As Double = 1.0 / dFactor
          ' For example, V=(2,4,4) and F=2 give dInv=0.5, the vector (1,2,2) and a length of 3.
          Dim vecO As Vector3d = vecV * dInv
          DA.SetData(0, vecO)
          DA.SetData(1, vecO.Length)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VectorDivide_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{310E1065-D03A-4858-BCD1-809D39C042AF}")
      End Get
    End Property

  End Class
End Namespace
