' Adds two operands through the generic dispatcher. It overrides the integer, double, point,
' vector, complex and colour pairs, and every other pair keeps the base class error. The two
' generic inputs registered here become operands A and B.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace OperatorComponents
Public Class Operator_Addition_OBSOLETE
    Inherits AbstractGenericOperator

#Region "Constructors"

    Public Sub New()
        MyBase.New("加法", "A+B", "数学加法")
    End Sub

#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Addition_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{D18DB32B-7099-4eea-85C4-8BA675EE8EC3}")
        End Get
    End Property
    ''' <summary>
    ''' Hidden exposure keeps the component out of the toolbar panels.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("A", "A", "加法的第1项", GH_ParamAccess.item)
        pManager.AddGenericParameter("B", "B", "加法的第2项", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' The sum is computed in Long so it cannot overflow. For example, 2147483647 + 1 gives
    ''' 2147483648, which is above Integer.MaxValue, so it is returned as the Double 2147483648.0.
    ''' Any sum in range comes back as an Integer.
    ''' </summary>
    Protected Overloads Overrides Function IntInt(ByVal A As Integer, ByVal B As Integer) As Object
        Dim r As Long = Convert.ToInt64(A) + Convert.ToInt64(B)
        If r > Integer.MaxValue OrElse r < Integer.MinValue Then
            Return Convert.ToDouble(r)
        Else
            Return Convert.ToInt32(r)
        End If
    End Function

    Protected Overloads Overrides Function NumNum(ByVal A As Double, ByVal B As Double) As Object
        Return A + B
    End Function

    Protected Overloads Overrides Function PtPt(ByVal A As Point3d, ByVal B As Point3d) As Object
        Return A + B
    End Function

    Protected Overloads Overrides Function VecVec(ByVal A As Vector3d, ByVal B As Vector3d) As Object
        Return A + B
    End Function

    Protected Overloads Overrides Function PtVec(ByVal A As Point3d, ByVal B As Vector3d) As Object
        Return A + B
    End Function

    Protected Overloads Overrides Function VecPt(ByVal A As Vector3d, ByVal B As Point3d) As Object
        Return A + B
    End Function

    Protected Overloads Overrides Function CpxCpx(ByVal A As Complex, ByVal B As Complex) As Object
        Return A + B
    End Function

    ''' <summary>
    ''' Alpha, red, green and blue are each summed channel by channel, held in R, G, B2 and A2
    ''' respectively, and passed to ColourFromARGB in that ARGB order. The sums can exceed 255.
    ''' </summary>
    Protected Overrides Function ColCol(ByVal A As Drawing.Color, ByVal B As Drawing.Color) As Object
        Dim R As Integer = CInt(A.A) + B.A
        Dim G As Integer = CInt(A.R) + B.R
        Dim B2 As Integer = CInt(A.G) + B.G
        Dim A2 As Integer = CInt(A.B) + B.B
        Return ColourComponents.ColourUtil.ColourFromARGB(R, G, B2, A2)
    End Function

End Class
End Namespace
