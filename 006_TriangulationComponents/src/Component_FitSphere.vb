Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Geometry
Imports Rhino
Imports Rhino.Collections

''' <summary>
''' Fits a sphere to a point list and outputs its center, radius and surface.
''' </summary>
Public Class Component_FitSphere
    Inherits GH_Component

    ''' <summary>
    ''' Registers the component's name, nickname, description, category and subcategory as shown in
    ''' the Grasshopper toolbar.
    ''' </summary>
    Public Sub New()
        MyBase.New("球体拟合", "SFit", "将一组3D点拟合成一个球", "曲面", "基础元素")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        ' List access delivers the whole point list to a single SolveInstance call, which the fit
        ' needs.
        pManager.AddPointParameter("点", "P", "用于拟合的点", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddPointParameter("中心", "C", "已拟合球体的中心", GH_ParamAccess.item)
        pManager.AddNumberParameter("半径", "R", "已拟合球体的半径", GH_ParamAccess.item)
        pManager.AddSurfaceParameter("球体", "S", "球体曲面", GH_ParamAccess.item)
    End Sub


    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            ' Both exposure flags are combined with Or, so the component carries the tertiary and
            ' obscure settings together.
            Return GH_Exposure.tertiary Or GH_Exposure.obscure
        End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.SphereFit_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' The GUID identifies this component in saved definitions, so it must stay fixed.
            Return New Guid("{E7FFB3AF-2D77-4804-A260-755308BF8285}")
        End Get
    End Property

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim _pts As New List(Of GH_Point)
        ' If the input cannot be read, nothing is set and no message is added.
        If (DA.GetDataList(0, _pts)) Then
            Dim inValid As List(Of GH_Point) = DA.Util_RemoveNullRefs(_pts)
            ' Nulls are removed first, so three non-null points are required.
            If (inValid.Count < 3) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "用于拟合球体的点不足，你最少需要3个。")
                Return
            End If

            Dim pts As New Point3dList(inValid.Count)
            ' The loop walks the original _pts and skips Nothing entries itself, so pts receives
            ' only non-null points.
            For Each p As GH_Point In _pts
                If (p IsNot Nothing) Then pts.Add(p.Value)
            Next

            ' An invalid result goes to the Else branch.
            Dim sphere As Sphere = Sphere.FitSphereToPoints(pts)
            If (sphere.IsValid) Then
                ' A valid fit with a radius below SqrtEpsilon is rejected, and no output is set.
                If (sphere.Radius < RhinoMath.SqrtEpsilon) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "球体拟合具有无效的半径")
                    Return
                End If

                ' All three outputs come from the same Sphere value, so the center, radius and
                ' surface always match.
                DA.SetData(0, sphere.Center)
                DA.SetData(1, sphere.Radius)
                DA.SetData(2, sphere)
            Else
                ' No output is set on this path either, so downstream components receive empty
                ' data.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "球体无法被拟合")
            End If
        End If
    End Sub
End Class
