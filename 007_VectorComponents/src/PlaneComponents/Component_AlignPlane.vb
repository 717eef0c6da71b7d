' Spins a plane about its own Z axis so its X axis lines up with a guide direction projected into
' the plane, and reports the spin angle in radians. The normal and origin never change, so only
' the in-plane orientation is adjusted. A zero-length guide is an error: the plane is returned
' unrotated with an angle of 0.
Imports System


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Rhino
Imports Rhino.Geometry

Namespace PlaneComponents
    Public Class Component_AlignPlane : Inherits GH_Component
        Public Sub New()
            MyBase.New("对齐平面", "对齐", "执行最小旋转以将平面与导引向量对齐", "向量", "平面")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{E76040EC-3B91-41e1-8E00-C74C23B89391}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.StraightenPlane_24x24
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "要校正的平面", GH_ParamAccess.item)
            pManager.AddVectorParameter("方向", "D", "校正的导引方向", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("平面", "P", "已校正的平面", GH_ParamAccess.item)
            pManager.AddNumberParameter("角度", "A", "旋转角度", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim p As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
            Dim v As Rhino.Geometry.Vector3d = Rhino.Geometry.Vector3d.Unset

            If Not DA.GetData(0, p) Then Return
            If Not DA.GetData(1, v) Then Return

            If Not p.IsValid Then Return
            If Not v.IsValid Then Return

            If v.Length = 0.0 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, _
                                     "无法使用一个0长度的导引向量来校正平面。")
                DA.SetData(0, p)
                DA.SetData(1, 0.0)

                Return
            End If

            Dim x_val, y_val As Double

            ' ClosestParameter on Origin + v gives v's components along the plane's X and Y axes,
            ' which is the guide projected into the plane.
            p.ClosestParameter((p.Origin + v), x_val, y_val)

            ' Atan2 with the X component first measures the projected guide's angle from the Y
            ' axis. A guide along X gives x_val=1, y_val=0 and a=π/2, so there is no rotation. A
            ' guide along Y gives a=0 and a quarter turn that carries X onto Y.
            Dim a As Double = Math.Atan2(x_val, y_val)
            p.Rotate((-a + (0.5 * Math.PI)), p.ZAxis, p.Origin)

            DA.SetData(0, p)
            ' The reported angle is the same value passed to Rotate, so it lies between -π/2 and
            ' 3π/2 rather than being reduced to a smallest signed turn.
            DA.SetData(1, (0.5 * Math.PI) - a)
        End Sub
    End Class
End Namespace
