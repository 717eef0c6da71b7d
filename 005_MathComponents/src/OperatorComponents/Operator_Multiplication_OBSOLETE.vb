' Multiplies two operands through AbstractGenericOperator's type-pair hooks for integers, numbers,
' vectors, points, complex numbers and colours. Its exposure is hidden, and its Guid is the
' UpgradeFrom value of MultiplicationUpdater, so loaded instances can be swapped for
' Component_VariableMultiplication. Colour products work on channel fractions: two colours
' multiply their 0–1 channels, while a number scales the 0–255 channels before dividing by 255.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports MathComponents.ColourComponents

Namespace OperatorComponents
Public Class Operator_Multiplication_OBSOLETE
    Inherits AbstractGenericOperator

    ''' <summary>
    ''' 1/255, converting a 0–255 channel into a fraction.
    ''' </summary>
    Private Shared OneOver255 As Double = 1 / 255

    Public Sub New()
        MyBase.New("乘法", "A×B", "数学乘法")
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.Multiplication_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{B8963BB1-AA57-476e-A20E-ED6CF635A49C}")
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddGenericParameter("A", "A", "乘法的第一项", GH_ParamAccess.item)
        pManager.AddGenericParameter("B", "B", "乘法的第二项", GH_ParamAccess.item)
    End Sub

    Protected Overrides Function IntInt(A As Integer, B As Integer) As Object
        ' Widening both factors to Int64 keeps the product exact. 50000 × 50000 = 2,500,000,000
        ' exceeds Int32.MaxValue and is returned as a Double, while 300 × 4 = 1200 stays an Int32.
        Dim R As Int64 = Convert.ToInt64(A) * Convert.ToInt64(B)
        If R > Int32.MaxValue OrElse R < Int32.MinValue Then
            Return Convert.ToDouble(R)
        Else
            Return Convert.ToInt32(R)
        End If
    End Function

    Protected Overrides Function NumNum(A As Double, B As Double) As Object
        Return A * B
    End Function

    Protected Overrides Function VecVec(A As Vector3d, B As Vector3d) As Object
        ' For two RhinoCommon Vector3d values, * is the dot product, so the result is a Double,
        ' not a vector.
        Return A * B
    End Function

    Protected Overrides Function NumVec(A As Double, B As Vector3d) As Object
        Return A * B
    End Function

    Protected Overrides Function VecNum(A As Vector3d, B As Double) As Object
        Return A * B
    End Function

    Protected Overrides Function PtNum(A As Point3d, B As Double) As Object
        Return A * B
    End Function

    Protected Overrides Function NumPt(A As Double, B As Point3d) As Object
        Return A * B
    End Function

    Protected Overrides Function CpxCpx(A As Complex, B As Complex) As Object
        Return A * B
    End Function

    Protected Overrides Function ColCol(A As Color, B As Color) As Object
        Dim alpha, red, green, blue As Double
        ' Both channels are reduced to fractions before multiplying, so the product stays between
        ' 0 and 1. Alpha 255 with alpha 128 gives 1 × 0.502 ≈ 0.502.
        alpha = OneOver255 * A.A * (OneOver255 * B.A)
        red = OneOver255 * A.R * (OneOver255 * B.R)
        green = OneOver255 * A.G * (OneOver255 * B.G)
        blue = OneOver255 * A.B * (OneOver255 * B.B)
        Return ColourUtil.ColourFromARGB(alpha, red, green, blue)
    End Function

    Protected Overrides Function NumCol(A As Double, B As Color) As Object
        Dim alpha, red, green, blue As Double
        ' The channel is scaled by the number and then converted to a fraction. R=200 times 0.5
        ' gives 100/255 ≈ 0.392.
        alpha = B.A * A * OneOver255
        red = B.R * A * OneOver255
        green = B.G * A * OneOver255
        blue = B.B * A * OneOver255
        Return ColourUtil.ColourFromARGB(alpha, red, green, blue)
    End Function

    Protected Overrides Function ColNum(A As Color, B As Double) As Object
        Dim alpha, red, green, blue As Double
        ' Same scaling as NumCol with the operands swapped, so colour × number and number × colour
        ' agree.
        alpha = A.A * B * OneOver255
        red = A.R * B * OneOver255
        green = A.G * B * OneOver255
        blue = A.B * B * OneOver255
        Return ColourUtil.ColourFromARGB(alpha, red, green, blue)
    End Function
End Class
End Namespace
