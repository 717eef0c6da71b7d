' Generic power operator: overrides on AbstractGenericOperator raise A to the power B for integer,
' number and complex pairs. Points, vectors and colours are raised component by component with a
' numeric exponent. Integer pairs return an Integer only when the result is whole and fits in one.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace OperatorComponents

    Public Class Operator_Power
        Inherits AbstractGenericOperator

#Region " Component "

        Public Sub New()
            MyBase.New("幂", "Pow", _
                       "计算A的B次方。")
        End Sub
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
            Get
                Return My.Resources.Power_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{78FED580-851B-46fe-AF2F-6519A9D378E0}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("A", "A", "底数", GH_ParamAccess.item)
            pManager.AddGenericParameter("B", "B", "指数", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("结果", "R", "A的B次方", GH_ParamAccess.item)
        End Sub

#End Region

        Protected Overrides Function IntInt(A As System.Int32, B As System.Int32) As Object

            ' Works in Double and then narrows. 2^3 gives 8.0, which is returned as Integer 8.
            ' 2^-1 gives 0.5, which stays a Double. 2^40 exceeds Integer.MaxValue, so it is also
            ' returned as a Double.
            Dim y2 As Double = Math.Pow(A, B)
            If y2 < Integer.MinValue Then Return y2
            If y2 > Integer.MaxValue Then Return y2
            If y2 = CInt(y2) Then Return CInt(y2) ' Is a whole number

            Return y2

        End Function
        Protected Overrides Function NumNum(A As System.Double, B As System.Double) As Object
            Return Math.Pow(A, B)
        End Function

        Protected Overrides Function CpxCpx(A As Complex, B As Complex) As Object
            Return A.Power(B)
        End Function

        Protected Overrides Function PtNum(A As Rhino.Geometry.Point3d, B As System.Double) As Object
            ' Each coordinate is raised on its own, so (2,3,-1) with B = 2 gives (4,9,1).
            Return New Rhino.Geometry.Point3d(Math.Pow(A.X, B), Math.Pow(A.Y, B), Math.Pow(A.Z, B))
        End Function
        Protected Overrides Function VecNum(A As Rhino.Geometry.Vector3d, B As System.Double) As Object
            Return New Rhino.Geometry.Vector3d(Math.Pow(A.X, B), Math.Pow(A.Y, B), Math.Pow(A.Z, B))
        End Function
        ''' <summary>
        ''' Scales each channel, alpha included, to the range 0 to 1 before raising it to B. Channel
        ''' 128 with B = 2 becomes about 0.502 and then about 0.252, so any B above 1 darkens
        ''' colours and lowers opacity.
        ''' </summary>
        Protected Overrides Function ColNum(A As System.Drawing.Color, B As System.Double) As Object

            ' Unpack argb's
            Dim alpha As Double = A.A / 255
            Dim red As Double = A.R / 255
            Dim green As Double = A.G / 255
            Dim blue As Double = A.B / 255

            ' Raise to the power and repack
            Return ColourComponents.ColourUtil.ColourFromARGB(Math.Pow(alpha, B), Math.Pow(red, B), Math.Pow(green, B), Math.Pow(blue, B))

        End Function

    End Class

End Namespace
