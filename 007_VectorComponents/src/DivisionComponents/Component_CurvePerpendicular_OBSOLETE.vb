' Hidden, iconless component that divides a curve into N equal-length segments and builds a plane
' at each division point with the tangent as its normal. It reads the curve as goo, unwraps it,
' divides it with the end parameters included and calls SetData on both item outputs once per
' division parameter.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry

Namespace DivisionComponents
    Public Class Component_CurvePerpendicular_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Perp Frames [OBSOLETE]", "Frm", "OBSOLETE_COMPONENT replaced by a New Perpendicular frame routine", "曲线", "实用")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("曲线", "C", "要分隔的曲线", GH_ParamAccess.item)
            pManager.AddIntegerParameter("Number", "N", "分段数", GH_ParamAccess.item, 10)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("框架", "F", "曲率框架", GH_ParamAccess.item)
            pManager.AddNumberParameter("参数", "t", "分隔点处的参数值", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iCurveGoo As Types.GH_Curve = Nothing
            Dim iCount As Integer = -1

            If Not DA.GetData(0, iCurveGoo) Then
                Return
            End If

            If Not DA.GetData(1, iCount) Then
                Return
            End If

            ' A null curve wrapper or a count of zero or less ends the solve silently.
            If iCurveGoo Is Nothing Or iCount <= 0 Then
                Return
            End If

            Dim C As Curve = iCurveGoo.Value

            ' Only an empty wrapped curve reports an error.
            If C Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线对象无法被重建")
                Return
            End If

            Dim ParamValues() As Double = C.DivideByCount(iCount, True)

            ' A failed division returns without a message.
            If ParamValues Is Nothing Then
                Return
            End If

            For Each t As Double In ParamValues
                ' The tangent becomes the plane normal, so the plane's in-plane axes come from the
                ' constructor alone.
                Dim plane As New Plane(C.PointAt(t), C.TangentAt(t))
                DA.SetData(0, plane)
                DA.SetData(1, t)
            Next
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' Hidden keeps the component off the toolbar while its GUID still lets saved files
                ' load it.
                Return GH_Exposure.hidden
            End Get
        End Property


        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                ' No icon is supplied.
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{6DA4B70C-CE98-4d52-A2BB-2FADCCF39DA0}")
            End Get
        End Property
    End Class
End Namespace
