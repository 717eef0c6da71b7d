' Tangent component that applies Math.Tan directly in every hook. Integers are widened to double,
' points, vectors and interval ends are mapped one coordinate at a time, and complex input uses
' Complex.Tan. No result is clamped, so inputs near odd multiples of π/2 come out as very large
' finite numbers, e.g. about 1.63e16 at π/2.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace FunctionComponents
    Public Class FuncTan
        Inherits AbstractGenericFunction

        Public Sub New()
            MyBase.New("正切", "Tan", "计算一个值的正切值。", "数学", "三角学")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            MyBase.RegisterInputParams(pManager)
            DirectCast(pManager(0), Parameters.Param_GenericObject).AngleParameter = True
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' The primary flag places it in the first toolbar section, combined with the
                ' obscure flag.
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{0F31784F-7177-4104-8500-1F4F4A306DF4}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Tangent_24x24
            End Get
        End Property

        Protected Overrides Function Func_Int(ByVal x As Integer) As Object
            Return Math.Tan(CDbl(x))
        End Function

        Protected Overrides Function Func_Num(ByVal x As Double) As Object
            Return Math.Tan(x)
        End Function

        Protected Overrides Function Func_Cpx(ByVal x As Complex) As Object
            Return x.Tan()
        End Function

        Protected Overrides Function Func_Pt(ByVal p As Point3d) As Object
            Return New Point3d(Math.Tan(p.X), Math.Tan(p.Y), Math.Tan(p.Z))
        End Function

        Protected Overrides Function Func_Vec(ByVal p As Vector3d) As Object
            Return New Vector3d(Math.Tan(p.X), Math.Tan(p.Y), Math.Tan(p.Z))
        End Function

        Protected Overrides Function Func_Dom(ByVal x As Interval) As Object
            ' Each end is mapped separately, so (0, π/4) becomes (0, about 1). Ends on either side
            ' of π/2, such as (1, 2), come out reversed as about (1.557, -2.185).
            Return New Interval(Math.Tan(x.T0), Math.Tan(x.T1))
        End Function
    End Class
End Namespace
