' Grasshopper component with a variable number of tree inputs, built on the IGH_VarParamComponent
' interface, that merges all inputs into one output tree. The first two inputs are fixed, and
' further inputs can be added. ConstructVariable creates each new input, and ParametersModified
' renumbers all inputs through FixParameterFields so their names match their positions. The merge
' writes into the output's volatile data on the first iteration only.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data

Namespace MergeComponents

Public Class Component_MergeN
    Inherits GH_Component
    Implements IGH_VarParamComponent

    Public Sub New()
        MyBase.New("Merge Multiple", "合并", "Merge multiple input streams into one", "集合", "树")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("流0", "0", "Input stream #1", GH_ParamAccess.tree)
        pManager.AddGenericParameter("流1", "1", "Input stream #2", GH_ParamAccess.tree)
        ' Nicknames are locked because they are the input's position number, which renumbering
        ' sets.
        CType(pManager(0), IGH_ActiveObject).MutableNickName = False
        CType(pManager(1), IGH_ActiveObject).MutableNickName = False
        pManager(0).Optional = True
        pManager(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("流", "S", "已合并的数据流", GH_ParamAccess.tree)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' Every input tree is read in one pass at iteration 0, so later iterations return at once.
        If DA.Iteration > 0 Then Return
        DA.DisableGapLogic()
        'Clear the output structure first (important)
        Dim tree = CType(Me.Params.Output(0).VolatileData, GH_Structure(Of IGH_Goo))
        ' Clearing makes the merge start from an empty tree, so the output holds only this
        ' solution's inputs.
        tree.Clear()
        'Merge all input structures
        For i As Integer = 0 To Me.Params.Input.Count - 1
            Dim branch = CType(Me.Params.Input(i).VolatileData, GH_Structure(Of IGH_Goo))
            ' MergeStructure appends items to branches that share a path, so inputs are merged in
            ' index order.
            tree.MergeStructure(branch)
        Next
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{0B6C5DAC-6C93-4158-B8D1-CA3187D45F25}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property

#Region "IGH_VarParamComponent"
    ''' <summary>
    ''' Only the input side can vary; the single output stays fixed.
    ''' </summary>
    Public ReadOnly Property IsInputVariable As Boolean Implements IGH_VarParamComponent.IsInputVariable
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property IsOutputVariable As Boolean Implements IGH_VarParamComponent.IsOutputVariable
        Get
            Return False
        End Get
    End Property
    Private Sub FixParameterFields(param As IGH_Param, index As Integer)
        ' For index 3 this gives nickname "3", name "流3" and description "Input stream #3".
        param.NickName = String.Format("{0}", index)
        param.Name = String.Format("流{0}", index)
        param.Description = String.Format("Input stream #{0}", index)
        CType(param, IGH_ActiveObject).MutableNickName = False
        param.Optional = True
        param.Access = GH_ParamAccess.tree
    End Sub
    Public Function IsVariableParam(e As GH_VarParamEventArgs) As Boolean Implements IGH_VarParamComponent.IsVariableParam
        If e.Side = GH_VarParamSide.Output Then Return False
        ' Indices 0 and 1 are reported as not variable, so the two registered inputs stay fixed
        ' and only inputs from index 2 up count as variable.
        If e.Index <= 1 Then Return False
        Return True
    End Function
    Public Function ConstructVariable(e As GH_VarParamEventArgs) As IGH_Param Implements IGH_VarParamComponent.ConstructVariable
        If e.Side = GH_VarParamSide.Input Then
            Dim param As New Param_GenericObject
            FixParameterFields(param, e.Index)
            Return param
        End If
        ' No output parameter is ever built, which matches IsOutputVariable returning False.
        Return Nothing
    End Function
    Public Sub ManagerConstructed(side As GH_VarParamSide, manager As Grasshopper.GUI.GH_VariableParameterManager) Implements IGH_VarParamComponent.ManagerConstructed

    End Sub
    ''' <summary>
    ''' After inputs are added or removed, every input is renamed from its new position. For
    ''' example, removing input 2 of four turns the old "3" into "2".
    ''' </summary>
    Public Sub ParametersModified(side As GH_VarParamSide) Implements IGH_VarParamComponent.ParametersModified
        If side = GH_VarParamSide.Input Then
            For i As Integer = 0 To Me.Params.Input.Count - 1
                FixParameterFields(Me.Params.Input(i), i)
            Next
        End If
    End Sub
#End Region

End Class

End Namespace
