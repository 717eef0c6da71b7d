Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    ''' <summary>
    ''' Arctangent, returning radians. No clamping is needed because Math.Atan accepts every double.
    ''' </summary>
    Public Class FuncATan
        Inherits AbstractGenericFunction

        ''' <summary>
        ''' Passes the base constructor the component's display strings, including a description
        ''' saying it finds the angle whose tangent is the input.
        ''' </summary>
        Public Sub New()
            MyBase.New("反正切", "ATan", "计算其正切值为指定值的角度。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            ' The base registration must run first, so that input 0 exists before it is cast and
            ' flagged as an angle.
            MyBase.RegisterInputParams(pManager)
            ' DirectCast assumes input 0 is a Param_GenericObject. Any other type throws
            ' InvalidCastException.
            DirectCast(pManager(0), Parameters.Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' The flags are combined with Or, so the component is both in the secondary group
                ' and marked obscure.
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Saved definitions find the component by this fixed GUID, so changing it would
                ' stop existing files from loading it.
                Return New Guid("{B4647919-D041-419e-99F5-FA0DC0DDB8B6}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ArcTangent_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            ' Integers are widened to Double and go through Func_Num, so 1 returns about 0.785 as
            ' a Double, not an Integer.
            Return Func_Num(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            ' For example, 1 gives π/4 (about 0.785), and the infinities give ±π/2.
            Return Math.Atan(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.ATan()
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            ' Each coordinate is mapped on its own, and CDbl unboxes the Object that Func_Num
            ' returns, so (1, 0, -1) becomes about (0.785, 0, -0.785).
            Return New Point3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            ' The same per-component mapping applies to vectors, so the result's direction and
            ' length are not kept.
            Return New Vector3d(CDbl(Func_Num(p.X)), CDbl(Func_Num(p.Y)), CDbl(Func_Num(p.Z)))
        End Function

        ''' <summary>
        ''' A reversed interval stays reversed, so [1, 0] becomes about [0.785, 0].
        ''' </summary>
        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Math.Atan is increasing, so an increasing interval stays increasing.
            Return New Interval(CDbl(Func_Num(x.T0)), CDbl(Func_Num(x.T1)))
        End Function
    End Class
End Namespace
