Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace ColourComponents
''' <summary>
''' Builds a display material from diffuse, specular and emission colours, a transparency and an
''' integer shine.
''' </summary>
Public Class Component_CreateOGLMaterial
    Inherits GH_Component

    Public Sub New()
        MyBase.New("创建材质", "材质", _
                   "创建OpenGL材质。", _
                   "显示", "预览")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        ' These defaults apply only when an input is unconnected, and differ from the initial
        ' values of the locals in SolveInstance.
        pManager.AddColourParameter("漫射", "Kd", "漫射通道的色彩", GH_ParamAccess.item, System.Drawing.Color.HotPink)
        pManager.AddColourParameter("反射", "Ks", "高光通道的色彩", GH_ParamAccess.item, System.Drawing.Color.White)
        pManager.AddColourParameter("自发光", "Ke", "材质的自发光色彩", GH_ParamAccess.item, System.Drawing.Color.Black)
        ' Transparency goes to DisplayMaterial exactly as entered, with no clamping. Only shine is
        ' limited in SolveInstance.
        pManager.AddNumberParameter("透明度", "T", "透明度(0.0=不透明,1.0=透明)", GH_ParamAccess.item, 0.0)
        ' Shine is an integer percentage, and SolveInstance converts it to the 0..1 fraction that
        ' DisplayMaterial takes.
        pManager.AddIntegerParameter("光泽", "S", "光泽度(0=无,1=低光泽,100=最大光泽)", GH_ParamAccess.item, 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        ' A Param_OGLShader instance is created and registered directly, so the output carries the
        ' GH_Material built in SolveInstance.
        Dim param As New Param_OGLShader
        pManager.AddParameter(param, "材质", "M", "产生的材质", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        ' Gray, White, Black, 0 and 0 only give each variable a value before GetData. A failed
        ' read outputs nothing, so these values never reach a material.
        Dim kd As System.Drawing.Color = System.Drawing.Color.Gray
        Dim ks As System.Drawing.Color = System.Drawing.Color.White
        Dim ke As System.Drawing.Color = System.Drawing.Color.Black
        Dim t As Double = 0.0
        Dim s As Integer = 0

        ' Every input must be read. If any GetData fails, no material is output.
        If (DA.GetData(0, kd)) Then
            ' The reads follow registration order: diffuse 0, specular 1, emission 2, transparency
            ' 3, shine 4.
            If (DA.GetData(1, ks)) Then
                If (DA.GetData(2, ke)) Then
                    If (DA.GetData(3, t)) Then
                        If (DA.GetData(4, s)) Then

                            ' Shine is mapped from 0..100 to 0..1, for example 35 gives 0.35.
                            ' Negative values clamp to 0, and values above 100 clamp to 1.
                            Dim specular As Double = s / 100.0
                            ' The division is floating point because of 100.0, so 35 gives 0.35
                            ' rather than 0. For example, -20 gives -0.2, which clamps to 0.0, and
                            ' 250 gives 2.5, which clamps to 1.0.
                            If (specular < 0.0) Then specular = 0.0
                            If (specular > 1.0) Then specular = 1.0

                            ' Arguments are diffuse, specular, ambient, emission, shine,
                            ' transparency. Ambient is always black here.
                            Dim mat As New Rhino.Display.DisplayMaterial(kd, ks, _
                                                                         System.Drawing.Color.Black, ke, _
                                                                         specular, _
                                                                         t)

                            ' The DisplayMaterial is wrapped in GH_Material so it can travel
                            ' through the Param_OGLShader output.
                            Dim goo As New GH_Material(mat)
                            DA.SetData(0, goo)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' Primary exposure places this component in the first group of its panel.
            Return GH_Exposure.primary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Saved definitions look the component up by this GUID, so it must not change.
            Return New Guid("{76975309-75A6-446a-AFED-F8653720A9F2}")
        End Get
    End Property


    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.CreateShader_24x24
        End Get
    End Property
End Class
End Namespace
