' Hidden component that samples a surface on a regular uv grid and returns points, normals and uv
' coordinates as flat lists. Inputs are read as goo and checked with IsValid before use. Unlike
' the tree-based version, samples off the face or with an invalid point or normal are dropped
' entirely, so list lengths vary and an index no longer maps to a grid position.
Imports System
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports System.Collections.Generic
Imports Grasshopper.Kernel.Data

Namespace DivisionComponents
	Public Class Component_DivideSurface_OBSOLETE
		Inherits GH_Component

		Public Sub New()
			MyBase.New("Divide Surface [OBSOLETE]", "Divide", "生成曲面上{uv}点的栅格", "曲面", "实用")
		End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' Hidden keeps it off the toolbar while saved files still load it by GUID.
                Return GH_Exposure.hidden
            End Get
        End Property
		Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
			pManager.AddSurfaceParameter("曲面", "S", "要分隔的曲面", GH_ParamAccess.item)
			pManager.AddIntegerParameter("U总数", "U", "{u}向的分段数", GH_ParamAccess.item, 10)
			pManager.AddIntegerParameter("V总数", "V", "{v}向的分段数", GH_ParamAccess.item, 10)
		End Sub

		Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
			pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.list)
            pManager.AddVectorParameter("法向", "N", "分隔点处的法向量", GH_ParamAccess.list)
            pManager.AddPointParameter("参数", "uv", "分隔点处的参数坐标", GH_ParamAccess.list)
            ' Output 2 starts with its preview hidden.
            pManager.HideParameter(2)
        End Sub

        Protected Overrides Sub SolveInstance(iData As IGH_DataAccess)
            Dim iSrf As Types.GH_Surface = Nothing
            Dim iU As Types.GH_Integer = Nothing
            Dim iV As Types.GH_Integer = Nothing

            If Not iData.GetData(0, iSrf) Then
                Return
            End If

            If Not iData.GetData(1, iU) Then
                Return
            End If

            If Not iData.GetData(2, iV) Then
                Return
            End If

            If Not iSrf.IsValid Then
                Return
            End If

            If Not iU.IsValid Then
                Return
            End If

            If Not iV.IsValid Then
                Return
            End If

            ' Counts of zero or less end the solve with no output.
            If iU.Value <= 0 Then Return
            If iV.Value <= 0 Then Return

            ' Compute divisions.
            Dim domU As Interval = iSrf.Face.Domain(0)
            Dim domV As Interval = iSrf.Face.Domain(1)

            ' E.g. domain [2,6] with U=4 gives dU=1, so u takes 2, 3, 4, 5 and 6.
            Dim dU As Double = domU.Length / iU.Value
            Dim dV As Double = domV.Length / iV.Value

            Dim ptrees As New List(Of Types.GH_Point)
            Dim vtrees As New List(Of Types.GH_Vector)
            Dim pxys As New List(Of Types.GH_Point)

            Dim Face As BrepFace = iSrf.Face

            ' The 0.1·dU slack on the limit keeps the last grid value despite floating-point drift
            ' in the running sum.
            For u As Double = domU.Min To domU.Max + 0.1 * dU Step dU
                For v As Double = domV.Min To domV.Max + 0.1 * dV Step dV
                    ' Any relation but Exterior is accepted, so boundary samples count as well as
                    ' interior ones.
                    If Face.IsPointOnFace(u, v) <> PointFaceRelation.Exterior Then
                        Dim ptree As Point3d = Face.PointAt(u, v)
                        ' Skipping before anything is added keeps the three lists parallel.
                        If ptree.IsValid = False Then Continue For
                        Dim ntree As Vector3d = Face.NormalAt(u, v)
                        If ntree.IsValid = False Then Continue For

                        ptrees.Add(New Types.GH_Point(ptree))
                        vtrees.Add(New Types.GH_Vector(ntree))
                        ' uv is stored as a point with Z set to 0.
                        pxys.Add(New Types.GH_Point(New Point3d(u, v, 0)))
                    End If

                Next
            Next

            ' All three outputs are flat lists with no row structure, so grid rows cannot be
            ' recovered from them.
            iData.SetDataList(0, ptrees)
            iData.SetDataList(1, vtrees)
            iData.SetDataList(2, pxys)

        End Sub

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{082976F0-C741-4df8-A1D4-89891BF8619F}")
            End Get
        End Property
	End Class
End Namespace
