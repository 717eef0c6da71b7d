' Solves one zero-twist frame at a curve parameter by asking GetPerpendicularFrames for a
' two-value parameter array and keeping the element that matches the request. The requested frame
' is therefore solved in the same call as a frame at the domain start, or as the first entry when
' the request is at or before the start. Parameters outside the domain only raise a warning and
' are still evaluated.
Imports System
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace DivisionComponents
	Public Class Component_CurvePerpFrame
		Inherits GH_Component

		Public Sub New()
            MyBase.New("垂直框架", "PFrame", "在曲线的指定参数处解算垂直(零扭)框架。", "曲线", "分析")
		End Sub

		Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item)
            pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item)
		End Sub

		Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPlaneParameter("框架", "F", "{t}处的垂直曲线框架", GH_ParamAccess.item)
		End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim iCurveGoo As Types.GH_Curve = Nothing
            Dim iParamGoo As Types.GH_Number = Nothing
            If Not DA.GetData(0, iCurveGoo) Then
                Return
            End If

            If Not DA.GetData(1, iParamGoo) Then
                Return
            End If

            If Not iParamGoo.IsValid Then
                Return
            End If

            Dim C As Curve = iCurveGoo.Value
            Dim dDomainMin As Double = C.Domain.Min
            Dim dDomainMax As Double = C.Domain.Max
            Dim ParamValue As Double = iParamGoo.Value

            ' The 1e-12 slack lets values that sit on an end up to rounding noise pass without a
            ' warning.
            If ParamValue < dDomainMin - 1.0E-12 OrElse ParamValue > dDomainMax + 1.0E-12 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "参数不在曲线区间内，结果可能在意料之外。")
            End If

            ' Two entries, indices 0 and 1, kept in increasing order.
            Dim ts(1) As Double

            ' At or before the domain start the request goes first and the domain midpoint second,
            ' e.g. domain [0,10] with t=0 gives {0,5}; otherwise the start leads, e.g. t=4 gives
            ' {0,4}.
            If ParamValue <= dDomainMin + 1.0E-12 Then
                ts(0) = ParamValue
                ts(1) = 0.5 * (dDomainMin + dDomainMax)
            Else
                ts(0) = dDomainMin
                ts(1) = ParamValue
            End If

            Dim Fs() As Plane = C.GetPerpendicularFrames(ts)

            ' A null or empty result reports an error and leaves the output unset.
            If Fs Is Nothing OrElse Fs.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "垂直框架无法被解算")
                Return
            End If

            ' The same test used to fill ts picks the matching element: Fs(0) for a request at or
            ' before the start, Fs(1) otherwise.
            If ParamValue <= dDomainMin + 1.0E-12 Then
                DA.SetData(0, Fs(0))
            Else
                DA.SetData(0, Fs(1))
                Return
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property


        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Resources.CurvePerpendicularFrame_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{69F3E5EE-4770-44b3-8851-AE10AE555398}")
            End Get
        End Property
    End Class
End Namespace
