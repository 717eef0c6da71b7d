Imports System
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports System.Collections.Generic

Namespace DivisionComponents
	''' <summary>
	''' Hidden version that returns frames as flat lists, kept so that files which use it still
	''' load.
	''' </summary>
	Public Class Component_SurfaceFrames_OBSOLETE
		Inherits GH_Component

		''' <summary>
		''' Initializes a new instance of the Surface Frames component.
		''' </summary>
		Public Sub New()
			MyBase.New("Surface Frames [OBSOLETE]", "框架", "生成曲面上{uv}框架的栅格", "曲面", "实用")
		End Sub

		Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

		''' <summary>
		''' Registers all the input parameters for this component.
		''' </summary>
		Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
			pManager.AddSurfaceParameter("曲面", "S", "要分隔的曲面", GH_ParamAccess.item)
			pManager.AddIntegerParameter("U总数", "U", "U向的分段数", GH_ParamAccess.item, 10)
			pManager.AddIntegerParameter("V总数", "V", "V向的分段数", GH_ParamAccess.item, 10)
		End Sub

		''' <summary>
		''' Registers all the output parameters for this component.
		''' </summary>
		Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
			pManager.AddPlaneParameter("框架", "F", "曲面框架", GH_ParamAccess.list)
            pManager.AddPointParameter("参数", "uv", "分隔点处的参数坐标", GH_ParamAccess.list)
            pManager.HideParameter(1)
        End Sub

		''' <summary>
		''' This is the method that actually does the work.
		''' </summary>
		''' <param name="DA">The DA object can be used to retrieve data from input parameters and
		''' to store data in output parameters.</param>
		Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iSrf As Types.GH_Surface = Nothing
            Dim iU As Types.GH_Integer = Nothing
            Dim iV As Types.GH_Integer = Nothing

            If Not DA.GetData(0, iSrf) Then
                Return
            End If

            If Not DA.GetData(1, iU) Then
                Return
            End If

            If Not DA.GetData(2, iV) Then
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

            If iU.Value <= 0 Then Return
            If iV.Value <= 0 Then Return

            Dim domU As Interval = iSrf.Face.Domain(0)
            Dim domV As Interval = iSrf.Face.Domain(1)

            Dim dU As Double = domU.Length / iU.Value
            Dim dV As Double = domV.Length / iV.Value

            Dim Frames As New List(Of Types.GH_Plane)
            Dim UVs As New List(Of Types.GH_Point)

            ' The bound is padded by half a step, so rounding error up to that amount still keeps
            ' the last row. The step after that lands a full step past the end, which stops the
            ' loop.
            For u As Double = domU.Min To domU.Max + 0.5 * dU Step dU
                For v As Double = domV.Min To domV.Max + 0.5 * dV Step dV
                    ' Untrimmed surfaces skip the trim test; on trimmed ones, only samples on the
                    ' face produce frames.
                    If iSrf.Value.IsSurface OrElse iSrf.IsPointOnFace(u, v) Then
                        Dim plan As Plane
                        ' A sample whose frame cannot be evaluated is dropped from both lists
                        ' together. Frames and uv points stay index-aligned, but no gaps mark the
                        ' missing samples.
                        If iSrf.Face.FrameAt(u, v, plan) Then
                            Frames.Add(New Types.GH_Plane(plan))
                            UVs.Add(New Types.GH_Point(New Point3d(u, v, 0)))
                        End If
                    End If
                Next
            Next

            DA.SetDataList(0, Frames)
            DA.SetDataList(1, UVs)

        End Sub

		''' <summary>
		''' Gets the unique ID for this component. Do not change this ID after release.
		''' </summary>
		Public Overrides ReadOnly Property ComponentGuid As Guid
			Get
				' Saved files find this component by this GUID, so it must stay fixed.
				Return New Guid("{59143F40-32F3-47c1-B9AE-1A09EB9C926B}")
			End Get
		End Property
	End Class
End Namespace
