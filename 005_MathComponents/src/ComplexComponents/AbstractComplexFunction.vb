' Serves as the base for single-input complex-number components. It registers one complex input,
' x, and one complex output, y. SolveInstance passes each valid input to PerformOperation and
' outputs its result. Subclasses supply PerformOperation, ComponentGuid and Icon.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Types.Complex


Namespace ComplexComponents
Public MustInherit Class AbstractComplexFunction
    Inherits GH_Component


    Public Sub New(ByVal iName As String, ByVal iAbbreviation As String, ByVal iDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
        MyBase.New(iName, iAbbreviation, iDescription, sCategory, sSubCategory)
    End Sub

    ''' <summary>
    ''' Implement this to actually perform the function
    ''' </summary>
    ''' <param name="x">Input 1</param>
    ''' <returns>Return value</returns>
    Protected MustOverride Function PerformOperation(ByVal x As Grasshopper.Kernel.Types.Complex) As Grasshopper.Kernel.Types.Complex


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddComplexNumberParameter("输入", "x", "输入的值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddComplexNumberParameter("Output", "y", "输出的值", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim x As Grasshopper.Kernel.Types.Complex = Nothing
        If (DA.GetData(0, x)) Then
            ' An invalid input produces no output, so PerformOperation only ever receives values
            ' that passed IsValid.
            If (x.IsValid) Then
                ' The result is output without a validity check; the subclass decides what its
                ' operation returns.
                Dim rv As Grasshopper.Kernel.Types.Complex = Me.PerformOperation(x)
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
