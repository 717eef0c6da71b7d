' Divides A by B through the type-pair hooks of AbstractGenericOperator, covering integer, number,
' vector, point, complex and colour operands. For every pair except complex by complex, a zero
' divisor adds an error message and returns Nothing instead of a value. Colours are divided
' channel by channel, including alpha, then scaled to the 0–1 range before being rebuilt with
' ColourUtil.ColourFromARGB.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports MathComponents.ColourComponents

Namespace OperatorComponents
Public Class Operator_Division
    Inherits AbstractGenericOperator

    ''' <summary>
    ''' Holds 1/255, used to rescale 0–255 colour channels into fractions.
    ''' </summary>
    Private Shared _255 As Double = 1 / 255

    Public Sub New()
        MyBase.New("除法", "A/B", "数学除法")
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.Division_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{9C85271F-89FA-4e9f-9F4A-D75802120CCC}")
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddGenericParameter("A", "A", "要被除的项(被除数)", GH_ParamAccess.item)
        pManager.AddGenericParameter("B", "B", "要用来除的项(除数)", GH_ParamAccess.item)
    End Sub

    Protected Overrides Function IntInt(A As Integer, B As Integer) As Object
        If B = 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Return Nothing
        Else
            ' In Visual Basic, / on Integers is floating-point division returning a Double, so 7
            ' and 2 give 3.5, not 3.
            Return A / B
        End If
    End Function

    Protected Overrides Function NumNum(A As Double, B As Double) As Object
        If B = 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Return Nothing
        Else
            Return A / B
        End If
    End Function

    Protected Overrides Function VecNum(A As Vector3d, B As Double) As Object
        If B = 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Return Nothing
        Else
            ' Each vector component is divided by B.
            Return A / B
        End If
    End Function

    Protected Overrides Function PtNum(A As Point3d, B As Double) As Object
        If B = 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Return Nothing
        Else
            Return A / B
        End If
    End Function

    Protected Overrides Function CpxCpx(A As Complex, B As Complex) As Object
        Return A / B
    End Function

    Protected Overrides Function ColNum(A As Color, B As Double) As Object
        If B = 0 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Return Nothing
        Else
            Dim alpha, red, green, blue As Double
            ' Alpha is divided too, so dividing by 2 halves the opacity as well as the colour.
            alpha = A.A / B
            red = A.R / B
            green = A.G / B
            blue = A.B / B
            ' Each channel ends as channel / B / 255. For R=200 and B=2, 100 × (1/255) ≈ 0.392 is
            ' passed for red.
            Return ColourUtil.ColourFromARGB(alpha * _255, red * _255, green * _255, blue * _255)
        End If
    End Function
End Class
End Namespace
