' Defines a two-input Grasshopper operator that returns the logarithm of value V to base B.
' Component_AbstractOperator receives only the inputs, the arithmetic, the toolbar placement, the
' icon and the identity from this class.
Imports Grasshopper.Kernel

Namespace OperatorComponents
    Public Class Component_NBaseLogarithm
        Inherits Component_AbstractOperator

#Region "Constructor"

        Public Sub New()
            MyBase.New("对数N", "LogN", "以N为底，返回一个数值的对数", "数学", "多项式")
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddNumberParameter("数值", "V", "值", GH_ParamAccess.item)
            pManager.AddNumberParameter("基准", "B", "对数底数", GH_ParamAccess.item)
        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double
            ' Math.Log(A, B) is ln A divided by ln B, so A = 8 and B = 2 give 3. A negative value
            ' or an invalid base such as 1 gives NaN rather than an exception.
            Return Math.Log(A, B)
        End Function

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' Or combines two exposure flags, which puts the component in the tertiary section
                ' and also marks it obscure.
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.LogarithmNBase_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{7AB8D289-26A2-4dd4-B4AD-DF5B477999D8}")
            End Get
        End Property

#End Region

    End Class

End Namespace
