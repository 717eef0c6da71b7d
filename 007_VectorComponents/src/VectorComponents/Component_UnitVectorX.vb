Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace VectorComponents
''' <summary>
''' Outputs the world X axis scaled by factor F. F defaults to 1, so leaving the input unconnected
''' still gives a unit vector.
''' </summary>
Public Class Component_UnitVectorX
  Inherits GH_Component

  Public Sub New()
    MyBase.New("单元X", "X", "平行于世界{x}轴的单元向量。", "向量", "向量")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddNumberParameter("系数", "F", "单元相乘", GH_ParamAccess.item, 1.0)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddVectorParameter("单元向量", "V", "世界{x}向量", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim factor As Double = Double.NaN
    If Not DA.GetData(0, factor) Then Return
    ' A NaN, infinite or unset factor leaves the output empty instead of producing an invalid
    ' vector.
    If Not RhinoMath.IsValidDouble(factor) Then Return

    ' A negative factor reverses the direction and zero gives a zero-length vector. For example, F
    ' = -2 gives (-2, 0, 0).
    DA.SetData(0, Vector3d.XAxis * factor)
  End Sub

#Region "Icon & Guid"

  ' <summary>
  ' Provides an Icon for every component that will be visible in the User Interface.
  ' Icons need to be 24x24 pixels.
  ' </summary>
  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.UnitVectorX_24x24
    End Get
  End Property

  ' <summary>
  ' Each component must have a unique Guid to identify it.
  ' It is vital this Guid doesn't change otherwise old ghx files
  ' that use the old ID will partially fail during loading.
  ' </summary>
  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{79F9FBB3-8F1D-4d9a-88A9-F7961B1012CD}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property
#End Region
End Class
End Namespace
