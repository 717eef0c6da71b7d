' Samples a surface on a regular grid of (U+1)×(V+1) parameters and outputs points, normals and uv
' coordinates as data trees with one branch per u row. Grid positions off a trimmed face or with
' an invalid point still take a slot holding null, so every branch has V+1 items and indices line
' up across the three outputs. Branch paths extend the input's target path and index, so results
' from different input surfaces land in separate branches.
Imports System
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports System.Collections.Generic
Imports Grasshopper.Kernel.Data

Namespace DivisionComponents
	Public Class Component_DivideSurface
        Inherits GH_Component

		Public Sub New()
            MyBase.New("分隔曲面", "SDivide", "生成曲面上{uv}点的栅格", "曲面", "实用")
		End Sub


		Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
			pManager.AddSurfaceParameter("曲面", "S", "要分隔的曲面", GH_ParamAccess.item)
            pManager.AddIntegerParameter("U总数", "U", "{u}向的分段数", GH_ParamAccess.item, 10)
            pManager.AddIntegerParameter("V总数", "V", "{v}向的分段数", GH_ParamAccess.item, 10)
        End Sub

		Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
			pManager.AddPointParameter("点", "P", "分隔点", GH_ParamAccess.tree)
            pManager.AddVectorParameter("法向", "N", "分隔点处的法向量", GH_ParamAccess.tree)
            pManager.AddPointParameter("参数", "uv", "分隔点处的参数坐标", GH_ParamAccess.tree)
            ' Output 2 starts with its preview hidden.
            pManager.HideParameter(2)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iSrf As Types.GH_Surface = Nothing
            Dim iU As Integer = 0
            Dim iV As Integer = 0

            If Not DA.GetData(0, iSrf) Then Return
            If Not DA.GetData(1, iU) Then Return
            If Not DA.GetData(2, iV) Then Return

            If iU <= 0 Then Return
            If iV <= 0 Then Return

            Dim domU As Interval = iSrf.Face.Domain(0)
            Dim domV As Interval = iSrf.Face.Domain(1)

            ' Even spacing, e.g. domain [0,1] with U=4 gives dU=0.25.
            Dim dU As Double = domU.Length / iU
            Dim dV As Double = domV.Length / iV

            ' The input's target path plus its index, e.g. path {0} at index 2 gives {0;2} and row
            ' i goes to {0;2;i}.
            Dim path As GH_Path = New GH_Path(DA.ParameterTargetPath(0))
            path = path.AppendElement(DA.ParameterTargetIndex(0))

            Dim pts As New GH_Structure(Of Types.GH_Point)()
            Dim nrmls As New GH_Structure(Of Types.GH_Vector)()
            Dim prms As New GH_Structure(Of Types.GH_Point)()

            ' Starts at -1 because it is raised at the top of each row, making the first row 0.
            Dim i As Integer = -1
            ' The extra 0.1·dU lets the last value still pass after floating-point build-up: with
            ' dU=0.25 the limit is 1.025, so 0, 0.25, 0.5, 0.75 and 1.0 are all sampled.
            For u As Double = domU.Min To domU.Max + 0.1 * dU Step dU
                i += 1
                Dim plist As List(Of GH_Point) = New List(Of GH_Point)()
                Dim nlist As List(Of GH_Vector) = New List(Of GH_Vector)()
                Dim qlist As List(Of GH_Point) = New List(Of GH_Point)()

                For v As Double = domV.Min To domV.Max + 0.1 * dV Step dV
                    ' Off-face samples put null into all three lists so positions stay aligned.
                    If iSrf.IsPointOnFace(u, v) = False Then
                        plist.Add(Nothing)
                        nlist.Add(Nothing)
                        qlist.Add(Nothing)
                        Continue For
                    End If

                    Dim ptree As Point3d = iSrf.Face.PointAt(u, v)
                    ' An invalid point likewise nulls all three slots.
                    If ptree.IsValid = False Then
                        plist.Add(Nothing)
                        nlist.Add(Nothing)
                        qlist.Add(Nothing)
                        Continue For
                    Else
                        plist.Add(New GH_Point(ptree))

                        ' A bad normal nulls only the normal slot; the point and uv for that
                        ' sample are kept.
                        Dim ntree As Vector3d = iSrf.Face.NormalAt(u, v)
                        If ntree.IsValid = False Then
                            nlist.Add(Nothing)
                        Else
                            nlist.Add(New GH_Vector(ntree))
                        End If
                    End If

                    ' The parameter pair is stored as a point with u in X, v in Y and Z set to 0.
                    qlist.Add(New GH_Point(New Point3d(u, v, 0)))
                Next

                pts.AppendRange(plist, path.AppendElement(i))
                nrmls.AppendRange(nlist, path.AppendElement(i))
                prms.AppendRange(qlist, path.AppendElement(i))
            Next

            DA.SetDataTree(0, pts)
            DA.SetDataTree(1, nrmls)
            DA.SetDataTree(2, prms)
        End Sub


		Public Overrides ReadOnly Property Exposure As GH_Exposure
			Get
                Return GH_Exposure.primary
            End Get
		End Property

		Protected Overrides ReadOnly Property Icon As Bitmap
			Get
                Return My.Resources.Resources.DivideSurface_24x24
			End Get
		End Property

		Public Overrides ReadOnly Property ComponentGuid As Guid
			Get
				Return New Guid("{5106BAFC-D5D4-4983-83E7-7BE3ED07F502}")
			End Get
		End Property
	End Class
End Namespace
