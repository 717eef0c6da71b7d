Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace OperatorComponents

    ''' <summary>
    ''' Supplies the Int32 and Double remainder cases to AbstractGenericOperator, whose constructor
    ''' receives the name, nickname and description.
    ''' </summary>
    Public Class Operator_Modulus
        Inherits AbstractGenericOperator

#Region " Component "

        Public Sub New()
            MyBase.New("取模", "Mod", _
                       "将两个数值相除并返回余数。(类似求余)")
        End Sub
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.Modulus_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Grasshopper identifies the component in saved documents by this GUID, so
                ' changing it would stop existing files from finding this component.
                Return New Guid("{431BC610-8AE1-4090-B217-1A9D9C519FE2}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' The flags are combined, so the component is placed in the secondary group and is
                ' also marked obscure.
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            ' Both inputs are generic with item access, so each solve receives one value of any
            ' type per input.
            pManager.AddGenericParameter("A", "A", "取模的第一个数值(被除数)", GH_ParamAccess.item)
            pManager.AddGenericParameter("B", "B", "取模的第二个数值(除数)", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            ' The output is generic because it may carry either an Int32 or a Double result.
            pManager.AddGenericParameter("结果", "R", "A/B的余数部分", GH_ParamAccess.item)
        End Sub

#End Region

        Protected Overrides Function IntInt(A As System.Int32, B As System.Int32) As Object
            ' VB Mod keeps the sign of A, so -7 Mod 3 gives -1, not 2. When B is 0, integer Mod
            ' throws DivideByZeroException.
            Return A Mod B
        End Function
        Protected Overrides Function NumNum(A As System.Double, B As System.Double) As Object
            ' Double Mod by 0 gives NaN rather than throwing. 7.5 Mod 2 gives 1.5.
            Return A Mod B
        End Function
    End Class

End Namespace
