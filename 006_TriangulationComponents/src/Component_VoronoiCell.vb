' Builds a single 3D Voronoi cell as a Brep by cutting a box around a seed point with its
' neighbour points. SolveInstance drops invalid and coincident neighbours, then takes the supplied
' box or a box around all the points. It slices a Cell3 by the remaining neighbours and wraps the
' result in a Brep, capping it when it is open.
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Geometry
Imports Rhino
Imports Rhino.Collections
Imports Grasshopper.Kernel.Geometry.Delaunay
Imports Grasshopper.Kernel.Geometry.Voronoi

Public Class Component_VoronoiCell
    Inherits GH_Component

    Public Sub New()
        MyBase.New("泰森单元", "VCell", "计算单个3D泰森单元", "网格", "三角剖分")
    End Sub
    Protected Overrides ReadOnly Property Icon() As Bitmap
        Get
            Return My.Resources.Voronoi3DCell_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{7B181BE1-30E7-4a97-915A-1B461741AEF8}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        pManager.AddPointParameter("点", "P", "泰森单元的种子点l", GH_ParamAccess.item)
        pManager.AddPointParameter("相邻", "N", "相邻点", GH_ParamAccess.list)
        pManager.AddBoxParameter("方盒", "B", "(可选)单元边界", GH_ParamAccess.item)
        pManager(2).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        pManager.AddBrepParameter("单元", "C", "泰森3D单元", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        '从Grasshopper中获取数据
        Dim _seed As Point3d = Point3d.Unset
        Dim _nbrs As New List(Of Point3d)
        Dim _bounds As GH_Box = Nothing

        If (DA.GetData(0, _seed) AndAlso DA.GetDataList(1, _nbrs)) Then
            ' The box is optional, so a failed read leaves _bounds as Nothing and the box is
            ' generated below.
            DA.GetData(2, _bounds)

            '检查数据的有效性
            If (Not _seed.IsValid) Then Return
            ' Walking backwards lets RemoveAt run without shifting entries not yet visited, so
            ' b_current in the warning is still the neighbour's original input index.
            For b_current As Integer = _nbrs.Count - 1 To 0 Step -1
                Dim n As Point3d = _nbrs(b_current)

                If (Not n.IsValid) Then
                    _nbrs.RemoveAt(b_current)
                ElseIf (_nbrs(b_current) = _seed) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"在索引{b_current}处找到重合点。")
                    _nbrs.RemoveAt(b_current)
                End If
            Next
            ' Reached when every neighbour was invalid or coincided with the seed.
            If (_nbrs.Count = 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "必须至少提供一个有效的相邻")
                Return
            End If

            '生成单元的边界
            Dim bounds As Box
            If (_bounds IsNot Nothing) Then
                bounds = _bounds.Value
            Else
                ' The default box spans the neighbours and the seed.
                Dim p As New Point3dList(_nbrs)
                p.Add(_seed)
                bounds = New Box(p.BoundingBox)
                ' When the seed and neighbours are all coplanar, for example, the box is flat;
                ' growing it by 0.01 on each axis gives the cell a volume to start from.
                If (bounds.Volume = 0) Then
                    bounds.Inflate(0.01, 0.01, 0.01)
                End If
            End If

            '生成单元
            Dim voronoiCell As New Cell3(_seed, bounds)
            voronoiCell.Slice(_nbrs)
            ' If slicing leaves no facets, an error is reported and nothing is output.
            If (voronoiCell.Facets.Count = 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "泰森单元为空")
                Return
            End If

            '将单元包装进Brep
            Dim brep As Brep = voronoiCell.ToBrep()
            ' An open Brep is capped at document tolerance. If capping returns Nothing, the
            ' uncapped Brep is rebuilt and output instead; a null Brep passes straight to the
            ' output.
            If (brep IsNot Nothing AndAlso Not brep.IsSolid) Then
                brep = brep.CapPlanarHoles(GH_Component.DocumentTolerance)
                If (brep Is Nothing) Then
                    brep = voronoiCell.ToBrep()
                End If
            End If
            DA.SetData(0, brep)
        End If
    End Sub
End Class
