' Re-orients a plane so its Z axis points along a given normal. It does this with a single
' rotation about the plane's own origin, so the X and Y axes follow the same turn. The normal
' input defaults to world Z. A zero-length normal leaves the plane unchanged and raises a warning.
Imports System


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Namespace PlaneComponents
    Public Class Component_AdjustPlane : Inherits GH_Component
        Public Sub New()
            MyBase.New("调整平面", "PAdjust", "调整平面以匹配新法向", "向量", "平面")
        End Sub

        Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
            Get
                Return My.Resources.AdjustPlane_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{9CE34996-D8C6-40d3-B442-1A7C8C093614}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "要调整的平面", GH_ParamAccess.item)
            ' With the default of world Z, an unconnected normal input turns the plane to face
            ' world up.
            pManager.AddVectorParameter("法向", "N", "新平面z轴向", GH_ParamAccess.item, Vector3d.ZAxis)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("平面", "P", "已调整的平面", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim p As Plane = Plane.WorldXY
            Dim v As Vector3d = Vector3d.ZAxis

            If Not DA.GetData(0, p) Then Return
            If Not DA.GetData(1, v) Then Return

            ' A zero vector gives no direction to rotate towards, so the input plane is passed
            ' through as it is rather than leaving the output empty.
            If v.IsZero Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, _
                                     "法向量不能0长度")
                DA.SetData(0, p)

                Return
            End If

            ' The rotation takes the current Z axis onto v and keeps the origin fixed; for
            ' example, WorldXY with v = (1,0,0) turns Z onto X and carries X onto -Z.
            Dim xform As Transform = Transform.Rotation(p.ZAxis, v, p.Origin)
            p.Transform(xform)

            DA.SetData(0, p)
        End Sub
    End Class
End Namespace
