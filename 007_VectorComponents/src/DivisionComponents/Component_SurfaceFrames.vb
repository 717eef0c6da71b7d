' Samples a surface's face on an even grid of parameter values and outputs the local frame at each
' sample, together with the (u,v) pair that produced it. SolveInstance reads the surface and the
' two division counts, splits each face domain into equal steps, and walks U values in the outer
' loop and V values in the inner loop. Each U value becomes one branch in both output trees, so
' frames and parameter points stay index-aligned branch by branch.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace DivisionComponents
Public Class Component_SurfaceFrames
    Inherits GH_Component

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Public Sub New()
        MyBase.New("曲面框架", "SFrames", "生成曲面上{uv}框架的栅格", "曲面", "实用")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddSurfaceParameter("曲面", "S", "要分隔的曲面", GH_ParamAccess.item)
        ' The counts are divisions, not samples: N divisions give N + 1 values in that direction,
        ' because both ends of the domain are sampled.
        pManager.AddIntegerParameter("U总数", "U", "U向的分段数", GH_ParamAccess.item, 10)
        pManager.AddIntegerParameter("V总数", "V", "V向的分段数", GH_ParamAccess.item, 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddPlaneParameter("框架", "F", "曲面框架", GH_ParamAccess.tree)
        pManager.AddPointParameter("参数", "uv", "分隔点处的参数坐标", GH_ParamAccess.tree)
        ' The uv output holds parameter pairs rather than real positions, so its preview is
        ' switched off.
        pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim ghBrep As GH_Surface = Nothing
        Dim ghNumU As GH_Integer = Nothing
        Dim ghNumV As GH_Integer = Nothing

        If Not DA.GetData(0, ghBrep) Then Return
        If Not DA.GetData(1, ghNumU) Then Return
        If Not DA.GetData(2, ghNumV) Then Return

        If Not ghNumU.IsValid Then Exit Sub
        If Not ghNumV.IsValid Then Exit Sub

        Dim numU As Integer = ghNumU.Value
        Dim numV As Integer = ghNumV.Value
        ' A zero or negative count ends the solve with no output and no runtime message.
        If numU <= 0 Then Exit Sub
        If numV <= 0 Then Exit Sub

        Dim SDomain0 As Interval = ghBrep.Face.Domain(0)
        Dim SDomain1 As Interval = ghBrep.Face.Domain(1)

        ' Steps are measured in the face's parameter space, so samples are evenly spaced in
        ' parameters, not necessarily in distance on the surface.
        Dim stepU As Double = SDomain0.Length / numU
        Dim stepV As Double = SDomain1.Length / numV

        ' Starting from the surface input's target path and item index gives each solve iteration
        ' its own subtree, so several surfaces never write into the same branches.
        Dim path As GH_Path = New GH_Path(DA.ParameterTargetPath(0))
        path = path.AppendElement(DA.ParameterTargetIndex(0))

        Dim Ftree As GH_Structure(Of GH_Plane) = New GH_Structure(Of GH_Plane)()
        Dim Ptree As GH_Structure(Of GH_Point) = New GH_Structure(Of GH_Point)()

        Dim brnch As Integer = -1
        ' The half-step added to the limit lets the loop reach Max despite rounding in the
        ' repeated additions, yet stops it before one extra value. Example: domain 0 to 1 with U =
        ' 4 gives step 0.25 and limit 1.125, so u takes 0, 0.25, 0.5, 0.75 and 1.
        For u As Double = SDomain0.Min To SDomain0.Max + 0.5 * stepU Step stepU
            brnch += 1
            Dim Flist As List(Of GH_Plane) = New List(Of GH_Plane)()
            Dim Plist As List(Of GH_Point) = New List(Of GH_Point)()

            For v As Double = SDomain1.Min To SDomain1.Max + 0.5 * stepV Step stepV
                ' An untrimmed surface keeps every sample; a trimmed face keeps only parameters
                ' inside its trimmed region, so a branch can hold fewer than V + 1 items.
                If ghBrep.Value.IsSurface OrElse ghBrep.IsPointOnFace(u, v) Then
                    Dim F As Plane = Nothing
                    ' A sample whose frame cannot be evaluated is left out of both lists together,
                    ' which keeps frame k matched with uv point k.
                    If ghBrep.Face.FrameAt(u, v, F) Then
                        Flist.Add(New GH_Plane(F))
                        ' The parameter pair is packed into a point with z = 0 so it can travel
                        ' through a point output.
                        Plist.Add(New GH_Point(New Point3d(u, v, 0)))
                    End If
                End If
            Next

            ' brnch counts U values from 0, so the last path element is the sample's position
            ' along U.
            Ftree.AppendRange(Flist, path.AppendElement(brnch))
            Ptree.AppendRange(Plist, path.AppendElement(brnch))
        Next

        DA.SetDataTree(0, Ftree)
        DA.SetDataTree(1, Ptree)
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.SurfaceFrames_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{332378F4-ACB2-43fe-8593-ED22BFEB2721}")
        End Get
    End Property

End Class

End Namespace
