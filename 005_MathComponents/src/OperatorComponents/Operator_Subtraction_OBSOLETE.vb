' Subtracts operand B from operand A through the generic dispatcher. It overrides the same type
' pairs as addition, and every other pair keeps the base class error. Input 0 is the minuend and
' input 1 the subtrahend.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace OperatorComponents
Public Class Operator_Subtraction_OBSOLETE
    Inherits AbstractGenericOperator

#Region "Constructors"
    Public Sub New()
        MyBase.New("减法", "A-B", "数学减法")
    End Sub

#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Subtraction_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{2C56AB33-C7CC-4129-886C-D5856B714010}")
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
        pManager.AddGenericParameter("A", "A", "被减去的项(被减数)", GH_ParamAccess.item)
        pManager.AddGenericParameter("B", "B", "要减去的项(减数)", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' The difference is computed in Long. For example, -2147483648 - 1 gives -2147483649, which is
    ''' below Integer.MinValue, so it is returned as a Double. A difference in range comes back as
    ''' an Integer.
    ''' </summary>
    Protected Overloads Overrides Function IntInt(ByVal A As Integer, ByVal B As Integer) As Object
        Dim r As Long = Convert.ToInt64(A) - Convert.ToInt64(B)
        If r > Integer.MaxValue OrElse r < Integer.MinValue Then
            Return Convert.ToDouble(r)
        Else
            Return Convert.ToInt32(r)
        End If
    End Function

    Protected Overloads Overrides Function NumNum(ByVal A As Double, ByVal B As Double) As Object
        Return A - B
    End Function

    ''' <summary>
    ''' In RhinoCommon, subtracting one Point3d from another gives the Vector3d from B to A.
    ''' </summary>
    Protected Overloads Overrides Function PtPt(ByVal A As Point3d, ByVal B As Point3d) As Object
        Return A - B
    End Function

    Protected Overloads Overrides Function VecVec(ByVal A As Vector3d, ByVal B As Vector3d) As Object
        Return A - B
    End Function

    Protected Overloads Overrides Function PtVec(ByVal A As Point3d, ByVal B As Vector3d) As Object
        Return A - B
    End Function

    Protected Overloads Overrides Function VecPt(ByVal A As Vector3d, ByVal B As Point3d) As Object
        ' The point is first converted to a vector, so the result is a vector: A minus the vector
        ' from the origin to B.
        Return A - New Vector3d(B)
    End Function

    Protected Overloads Overrides Function CpxCpx(ByVal A As Complex, ByVal B As Complex) As Object
        Return A - B
    End Function

    ''' <summary>
    ''' Alpha, red, green and blue are each subtracted channel by channel and passed to
    ''' ColourFromARGB in ARGB order. A channel can be negative, for example 10 - 200 = -190.
    ''' </summary>
    Protected Overrides Function ColCol(ByVal A As Drawing.Color, ByVal B As Drawing.Color) As Object
        Dim R As Integer = CInt(A.A) - B.A
        Dim G As Integer = CInt(A.R) - B.R
        Dim B2 As Integer = CInt(A.G) - B.G
        Dim A2 As Integer = CInt(A.B) - B.B
        Return ColourComponents.ColourUtil.ColourFromARGB(R, G, B2, A2)
    End Function

End Class
End Namespace
