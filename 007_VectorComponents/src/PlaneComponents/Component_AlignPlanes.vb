' Aligns a list of planes so neighbouring planes twist as little as possible. Each valid plane
' keeps its origin and normal and only gets a new X axis taken from the previously aligned plane.
' SolveInstance unwraps the goo list, turning null items into Plane.Unset, then picks a master
' plane and runs the chain in place. It then rewraps the list with invalid planes as null, so list
' length and order are preserved. Order matters, because every result becomes the reference for
' the next valid plane.
Imports System
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino
Imports Rhino.Geometry

Namespace PlaneComponents
    Public Class Component_AlignPlanes : Inherits GH_Component
        ''' <summary>
        ''' Initializes a new instance of the Component_AlignPlanes class.
        ''' </summary>
        Public Sub New()
            MyBase.New("对齐多平面", "对齐", _
                "通过一系列的最小旋转来对齐多个平面。", "向量", "平面")
        End Sub
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPlaneParameter("平面", "P", "要对齐的平面", GH_ParamAccess.list)
            pManager.AddPlaneParameter("控制", "M", "(可选)控制平面(若被省略，则P中第一个平面为控制平面).", GH_ParamAccess.item)
            pManager(1).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("平面", "P", "已对齐的平面", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim goo_pp As New List(Of GH_Plane)()
            Dim mp As Plane = Plane.Unset
            If Not DA.GetDataList(0, goo_pp) Then Return

            ' The success of this optional read is ignored; when nothing is supplied, mp stays
            ' Plane.Unset and the fallback below applies.
            DA.GetData(1, mp)

            Dim pp As New List(Of Plane)(goo_pp.Count)
            For Each goo As GH_Plane In goo_pp
                If goo Is Nothing Then
                    pp.Add(Plane.Unset)
                Else
                    pp.Add(goo.Value)
                End If
            Next

            ' Without a valid master, the first valid plane in the list is used, which aligns it
            ' to itself and leaves it unchanged. If no plane is valid, AlignPlanes returns False
            ' and the output is a list of nulls of the same length.
            If Not mp.IsValid Then
                For Each p As Plane In pp
                    If p.IsValid Then
                        mp = p
                        Exit For
                    End If
                Next
            End If

            AlignPlanes(pp, mp)

            Dim goo_result As New List(Of GH_Plane)()
            For Each p As Plane In pp
                If p.IsValid Then
                    goo_result.Add(New GH_Plane(p))
                Else
                    goo_result.Add(Nothing)
                End If
            Next

            DA.SetDataList(0, goo_result)
        End Sub

        ''' <summary>
        ''' Modifies the list in place. It returns False only for a null or empty list or an invalid
        ''' master. Invalid entries are skipped without breaking the chain, so the next valid plane
        ''' is aligned to the last valid result.
        ''' </summary>
        Public Shared Function AlignPlanes(ByVal planes As List(Of Plane), ByVal master As Plane) As Boolean
            If planes Is Nothing Then Return False
            If planes.Count = 0 Then Return False
            If Not master.IsValid Then Return False

            For i As Integer = 0 To planes.Count - 1
                If planes(i).IsValid Then
                    planes(i) = AlignPlane(master, planes(i))
                    master = planes(i)
                End If
            Next

            Return True
        End Function

        Private Shared Function AlignPlane(ByVal A As Plane, ByVal B As Plane) As Plane
            Dim Bo As Point3d = B.Origin
            Dim Bx As Vector3d = B.XAxis
            Dim By As Vector3d = B.YAxis
            Dim Bz As Vector3d = B.ZAxis

            ' With an angle tolerance of 0.49π, IsParallelTo reports 1 or -1 for nearly every
            ' pair. It reports 0 only when the normals are within about 1.8 degrees of
            ' perpendicular.
            Select Case A.ZAxis.IsParallelTo(B.ZAxis, 0.49 * Math.PI)
                Case 0
                    ' For near-perpendicular normals, A's X axis is not projected into B. Instead
                    ' it is turned by the same rotation that takes A's normal onto B's.
                    Dim _xf As Transform = Transform.Rotation(A.ZAxis, B.ZAxis, B.Origin)
                    Bx = A.XAxis
                    Bx.Transform(_xf)
                Case 1
                    Bx = B.ClosestPoint(Bo + A.XAxis) - Bo
                    Bx.Unitize()
                Case -1
                    ' For opposed normals the projected X axis is reversed, so a plane that has
                    ' turned over gets an X axis pointing away from A's.
                    Dim cp As Point3d = B.ClosestPoint(Bo + A.XAxis)
                    Bx = Bo - cp
                    Bx.Unitize()
            End Select

            ' Building Y as Bz × Bx keeps B's own normal, because the new Z is X × Y, which equals
            ' Bz when Bx lies in B. The result therefore differs from B only by a spin about its
            ' normal.
            Return New Plane(Bo, Bx, Vector3d.CrossProduct(Bz, Bx))
        End Function

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        ''' <summary>
        ''' Provides an Icon for every component that will be visible in the User Interface.
        ''' Icons need to be 24x24 pixels.
        ''' </summary>
        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.AlignPlanes_24x24
            End Get
        End Property

        ''' <summary>
        ''' Each component must have a unique Guid to identify it. 
        ''' It is vital this Guid doesn't change otherwise old ghx files 
        ''' that use the old ID will partially fail during loading.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{2318AEE8-01FE-4ea8-9524-6966023FC622}")
            End Get
        End Property
    End Class
End Namespace
