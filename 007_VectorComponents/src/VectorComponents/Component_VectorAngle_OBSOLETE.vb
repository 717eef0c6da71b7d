Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace VectorComponents
''' <summary>
''' Earlier two-input angle component with no plane input. Its hidden exposure keeps it off the
''' toolbar, while its Guid still lets saved documents load it.
''' </summary>
Public Class Component_VectorAngle_OBSOLETE
  Inherits GH_Component

  Public Sub New()
    MyBase.New("角度", "角度", "计算两向量间的角度。", "向量", "向量")
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddVectorParameter("向量A", "A", "第一个向量", GH_ParamAccess.item)
    pManager.AddVectorParameter("向量B", "B", "第二个向量", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddNumberParameter("角度", "A", "向量间的角度(弧度)", GH_ParamAccess.item)
    pManager.AddNumberParameter("优角", "R", "向量间的优角(弧度)", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim A, B As Vector3d
    A = Vector3d.Unset
    B = Vector3d.Unset

    If Not DA.GetData(0, A) OrElse Not DA.GetData(1, B) Then Return
    If Not A.IsValid OrElse Not B.IsValid Then Return
    ' Unitize normalises A and B in place, so their dot product below is the cosine of the angle.
    ' If either vector is zero-length, the method reports an error and stops.
    If Not A.Unitize Or Not B.Unitize Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Vector is zero-length")
      Return
    End If

    ' The clamp to [-1, 1] is needed because rounding can push the dot product of unit vectors to
    ' values like 1.0000000000000002, and Acos returns NaN outside that range.
    Dim theta As Double = Math.Acos(Math.Max(Math.Min(A * B, 1.0), -1.0))
    ' The reflex angle completes the turn. For example, theta = 0.5 gives a reflex angle of about
    ' 5.783.
    Dim reflex As Double = RhinoMath.TwoPI - theta

    DA.SetData(0, New GH_Number(theta))
    DA.SetData(1, New GH_Number(reflex))
  End Sub

#Region "Icon & Guid"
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
      Return New Guid("{152A264E-FC74-40e5-88CC-D1A681CD09C3}")
    End Get
  End Property
#End Region
End Class
End Namespace
