' Rotates a plane about its own Z axis through its origin by an angle input that may be given in
' radians or degrees. The degree setting is read from the angle parameter once per solution, at
' the first iteration, and reused for every later iteration.
Imports System


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Rhino
Imports Rhino.Geometry

Namespace PlaneComponents
    Public Class Component_RotatePlane : Inherits GH_Component
        Public Sub New()
            MyBase.New("旋转平面", "PRot", "绕平面z轴执行平面旋转", "向量", "平面")
        End Sub

        ''' <summary>
        ''' Cached UseDegrees flag of the angle input, refreshed at iteration 0 of each solution.
        ''' </summary>
        Private m_degrees As Boolean

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{F6F14B09-6497-4564-8403-09E4EB5A6B82}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.RotatePlane_24x24
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "要旋转的平面", GH_ParamAccess.item)
            pManager.AddAngleParameter("角度", "A", "绕平面Z轴的旋转(逆时针)(弧度)", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("平面", "P", "已旋转平面", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            If (DA.Iteration = 0) Then
                ' The cast expects input 1 to be a Param_Number; reading it once avoids repeating
                ' the lookup for every data item.
                m_degrees = CType((Params.Input(1)), Param_Number).UseDegrees
            End If

            Dim pl As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
            Dim angle As Double = Double.NaN

            If Not DA.GetData(0, pl) Then Return
            If Not DA.GetData(1, angle) Then Return

            If Not pl.IsValid Then Return
            If Not RhinoMath.IsValidDouble(angle) Then Return
            ' In degree mode, 90 becomes π/2, a quarter turn that carries X onto Y.
            If m_degrees Then angle = RhinoMath.ToRadians(angle)
            pl.Rotate(angle, pl.ZAxis, pl.Origin)

            DA.SetData(0, pl)
        End Sub
    End Class
End Namespace
