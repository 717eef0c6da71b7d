' Serves as the base for two-input complex-number components. It registers inputs A and B and a
' single result output, R. SolveInstance sends each pair of valid inputs to PerformOperation and
' outputs what it returns. Subclasses supply the operation, the GUID and the icon.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Types.Complex


Namespace ComplexComponents
Public MustInherit Class AbstractComplexOperator
    Inherits GH_Component


    Public Sub New(ByVal iName As String, ByVal iAbbreviation As String, ByVal iDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
        MyBase.New(iName, iAbbreviation, iDescription, sCategory, sSubCategory)
    End Sub


    ''' <summary>
    ''' Implement this to actually perform the function
    ''' </summary>
    ''' <param name="A">Input 1</param>
    ''' <param name="B">Input 2</param>
    ''' <returns>Return value</returns>
    Protected MustOverride Function PerformOperation(ByVal A As Grasshopper.Kernel.Types.Complex, ByVal B As Grasshopper.Kernel.Types.Complex) As Grasshopper.Kernel.Types.Complex


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddComplexNumberParameter("First number", "A", "First number", GH_ParamAccess.item)
        pManager.AddComplexNumberParameter("Second number", "B", "Second number", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddComplexNumberParameter("结果", "R", "结果", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim A As Grasshopper.Kernel.Types.Complex = Nothing
        Dim B As Grasshopper.Kernel.Types.Complex = Nothing

        If (DA.GetData(0, A) AndAlso DA.GetData(1, B)) Then
            ' Both operands must be valid; if either is invalid, the output is left unset for this
            ' iteration.
            If (A.IsValid AndAlso B.IsValid) Then
                ' Arguments are passed in input order, A then B. Subclasses can rely on this for
                ' non-commutative operations such as subtraction or division.
                Dim rv As Grasshopper.Kernel.Types.Complex = Me.PerformOperation(A, B)
                DA.SetData(0, rv)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the component guid
    ''' </summary>
    Public MustOverride Overrides ReadOnly Property ComponentGuid() As Guid

    ''' <summary>
    ''' Gets the component icon
    ''' </summary>
    Protected MustOverride Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
End Class
End Namespace
