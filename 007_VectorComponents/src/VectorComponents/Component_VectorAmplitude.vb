' Gives a vector a chosen length while keeping its direction, by unitizing it and then scaling. It
' implements IGH_InitCodeAware so an init code typed when the component is placed is sent to the
' amplitude input. The amplitude defaults to 1.0, so with only a vector connected the output is
' the unit vector.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace VectorComponents
  Public Class Component_VectorAmplitude
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
      MyBase.New("振幅", "Amp", "设置向量的振幅(长度)。", "向量", "向量")
    End Sub

    ''' <summary>
    ''' Input index 1 is the amplitude parameter, so the init code sets the length rather than the
    ''' vector.
    ''' </summary>
    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
      Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddVectorParameter("向量", "V", "基准向量", GH_ParamAccess.item)
      pManager.AddNumberParameter("振幅", "A", "振幅(长度)值", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddVectorParameter("向量", "V", "产生的向量", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim vecV As Vector3d = Vector3d.Unset
      Dim dAmp As Double = Double.NaN
      If DA.GetData(0, vecV) AndAlso DA.GetData(1, dAmp) Then
        If vecV.IsValid AndAlso
           Rhino.RhinoMath.IsValidDouble(dAmp) Then
          ' Unitizing first makes the result's length equal to the amplitude. For example, (0,3,4)
          ' with A=10 becomes (0,0.6,0.8), then (0,6,8).
          vecV.Unitize()
          ' A negative amplitude flips the direction. For example, A=-2 on (1,0,0) gives (-2,0,0).
          vecV *= dAmp
          DA.SetData(0, vecV)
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
        Return My.Resources.VectorAmplitude_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{6EC39468-DAE7-4ffa-A766-F2AB22A2C62E}")
      End Get
    End Property

  End Class
End Namespace
