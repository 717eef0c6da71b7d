' Rebuilds a plane from its origin and its X and Y axes, optionally reversed or swapped. Reversals
' are applied before the swap. Because the new plane's normal is X × Y, swapping or reversing a
' single axis turns the normal over, while reversing both keeps it.
Imports System


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Namespace PlaneComponents
    Public Class Component_FlipPlane : Inherits GH_Component
        Public Sub New()
            MyBase.New("翻转平面", "PFlip", "翻转或交换平面的轴", "向量", "平面")
        End Sub

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.PlaneFlip_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C73E1ED0-82A2-40B0-B4DF-8F10E445D60B}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "要调整的平面", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddBooleanParameter("反转X", "X", "反转x轴方向", GH_ParamAccess.item, False)
            pManager.AddBooleanParameter("反转Y", "Y", "反转y轴方向", GH_ParamAccess.item, False)
            ' Swap defaults to True, so an otherwise unset component already changes the plane.
            ' For example, WorldXY becomes X=(0,1,0), Y=(1,0,0) with its normal at (0,0,-1).
            pManager.AddBooleanParameter("交换轴", "S", "交换x和y轴方向", GH_ParamAccess.item, True)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("平面", "P", "已翻转的平面", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim p As Plane = Plane.WorldXY
            Dim flipX As Boolean = False
            Dim flipY As Boolean = False
            Dim swap As Boolean = False

            If Not DA.GetData(0, p) Then Return
            If Not DA.GetData(1, flipX) Then Return
            If Not DA.GetData(2, flipY) Then Return
            If Not DA.GetData(3, swap) Then Return

            Dim o As Point3d = p.Origin
            Dim x As Vector3d = p.XAxis
            Dim y As Vector3d = p.YAxis

            ' Flipping both X and Y on WorldXY gives X=(-1,0,0) and Y=(0,-1,0) and keeps the
            ' normal at +Z, which is a half turn about Z.
            If flipX Then x.Reverse()
            If flipY Then y.Reverse()
            If swap Then
                Dim tmp As Vector3d = x
                x = y
                y = tmp
            End If

            ' The origin is carried over unchanged; only the axes differ from the input.
            p = New Plane(o, x, y)
            DA.SetData(0, p)
        End Sub
    End Class
End Namespace
