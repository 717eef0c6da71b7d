' Multiplies any number of inputs by folding them left to right with the shared Multiplication
' operation. Its inputs are created and relabelled exactly as in Component_VariableAddition,
' reusing that class's marker nickname. Each iteration gathers the non-empty inputs, converts them
' via Operation.GooToQuickType and multiplies them into the first value. _emptyPaths is reset
' before the solution, collects paths of iterations with no operands, and is turned into empty
' output branches afterwards.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports MathComponents.Operations
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data

Namespace OperatorComponents
Public Class Component_VariableMultiplication
    Inherits GH_Component
    Implements IGH_InitCodeAware
    Implements IGH_VariableParameterComponent

    ''' <summary>
    ''' Paths of iterations where every input was empty. AfterSolveInstance turns them into empty
    ''' output branches.
    ''' </summary>
    Private ReadOnly _emptyPaths As HashSet(Of GH_Path)

    Public Sub New()
        MyBase.New("乘法", "A×B", "数学乘法", "数学", "运算符")
        _emptyPaths = New HashSet(Of GH_Path)
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        ' The second input (index 1) receives the init code.
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.Multiplication_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{CE46B74E-00C9-43C4-805A-193B69EA4A11}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        ' Uses the addition component's marker nickname so VariableParameterMaintenance can
        ' recognise inputs it has not yet named.
        pManager.AddGenericParameter(String.Empty, Component_VariableAddition.UnnamedConstant, String.Empty, GH_ParamAccess.item)
        pManager.AddGenericParameter(String.Empty, Component_VariableAddition.UnnamedConstant, String.Empty, GH_ParamAccess.item)
        VariableParameterMaintenance()
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "乘法的结果", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub BeforeSolveInstance()
        ' Cleared so that each solution starts with no recorded empty paths.
        _emptyPaths.Clear()
    End Sub

    Protected Overrides Sub AfterSolveInstance()
        If _emptyPaths.Count > 0 Then
            ' EnsurePath only creates the branch, keeping the output tree's shape aligned with the
            ' inputs even where no product exists.
            Dim outputStructure = DirectCast(Params.Output(0), Param_GenericObject).VolatileData
            For Each missingPath As GH_Path In _emptyPaths
                outputStructure.EnsurePath(missingPath)
            Next
        End If
        _emptyPaths.Clear()
    End Sub

    Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
        ' Gap logic is off, so an iteration without SetData contributes nothing; empty iterations
        ' are recorded below instead.
        access.DisableGapLogic()

        Dim inputs = New List(Of IGH_Goo)()
        For i As Integer = 0 To Params.Input.Count - 1
            Dim itm As IGH_Goo = Nothing
            ' Empty and null inputs are skipped, so a disconnected middle input does not
            ' contribute a factor; A=2, B empty, C=5 multiplies 2 by 5.
            If access.GetData(i, itm) AndAlso Not itm Is Nothing Then inputs.Add(itm)
        Next
        Dim quickValues = Operation.GooToQuickType(inputs)

        ' No operands: output nothing and record the path for an empty branch.
        If quickValues.Count = 0 Then
            _emptyPaths.Add(access.ParameterTargetPath(0))
            Return
        ElseIf quickValues.Count = 1 Then
            access.SetData(0, quickValues(0))
            Return
        End If

        Dim multiplier = Multiplication.Instance
        ' The running product lives in quickValues(0). For {2, 3, 4}: 2×3=6, then 6×4=24. A failed
        ' Perform adds an error and leaves the product unchanged, so that factor is ignored.
        For i As Integer = 1 To quickValues.Count - 1
            Dim left = quickValues(0), right = quickValues(i)
            Dim result As IGH_QuickCast = Nothing, errMsg As String = multiplier.Perform(left, right, result)
            If result Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, errMsg)
            Else
                quickValues(0) = result
            End If
        Next
        access.SetData(0, quickValues(0))
    End Sub

#Region "IGH_VariableParameterComponent"
    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        Return side = GH_ParameterSide.Input
    End Function

    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        ' Removing is refused for the output and when a single input is left, keeping at least one
        ' input.
        If side = GH_ParameterSide.Output OrElse Params.Input.Count < 2 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        ' New inputs carry the marker as name and nickname until VariableParameterMaintenance
        ' relabels them.
        Return New Param_GenericObject() With {
            .Name = Component_VariableAddition.UnnamedConstant,
            .NickName = Component_VariableAddition.UnnamedConstant
        }
    End Function

    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        Return True
    End Function

    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
        ' Letters are reassigned by position each time, so inputs stay lettered A, B, C… in order
        ' after edits.
        Dim sp As GH_StringPattern = New GH_StringPattern("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
        For i As Integer = 0 To Params.Input.Count - 1
            Dim param = Params.Input(i)
            param.Optional = True
            param.Access = GH_ParamAccess.item
            param.Name = sp.Next
            ' A nickname other than the marker was set by the user and is kept.
            If param.NickName = Component_VariableAddition.UnnamedConstant Then
                param.NickName = param.Name
            End If
            param.Description = String.Format("乘法的第{0}项", i + 1)
        Next
    End Sub
#End Region

End Class
End Namespace
