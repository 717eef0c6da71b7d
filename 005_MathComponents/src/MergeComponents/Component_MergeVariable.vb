' Grasshopper component that merges any number of input trees into one output tree and grows its
' own input list. Whenever the last input gains a source, a new empty input is appended, so a free
' slot is always there. Users can also insert or remove inputs, and VariableParameterMaintenance
' renumbers all of them after each change. The solve merges every input tree into a fresh
' structure on the first iteration.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters

Namespace MergeComponents

Public Class Component_MergeVariable
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    Public Sub New()
        MyBase.New("合并", "合并", "合并一群数据流", "集合", "树")
        ' This handler watches source changes on the component's parameters and drives the
        ' automatic extra input.
        AddHandler Params.ParameterSourcesChanged, New GH_ComponentParamServer.ParameterSourcesChangedEventHandler(AddressOf ParamSourcesChanged)
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Merge_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{3CADDDEF-1E2B-4c09-9390-0E8F78F7609F}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGenericParameter("数据1", "D1", "数据流1", GH_ParamAccess.tree)
        pManager.AddGenericParameter("数据2", "D2", "数据流2", GH_ParamAccess.tree)
        ' Names the two starting inputs D1 and D2 and makes them optional tree inputs.
        VariableParameterMaintenance()
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "合并的结果", GH_ParamAccess.tree)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        If DA.Iteration > 0 Then Return
        ' A new structure is built on each solve, so no earlier result has to be cleared.
        Dim tree As New GH_Structure(Of IGH_Goo)
        For i As Integer = 0 To Me.Params.Input.Count - 1
            Dim branch As GH_Structure(Of IGH_Goo) = Nothing
            ' Inputs that yield no tree are skipped. Because merging runs in index order, items
            ' from later inputs follow earlier ones in shared paths.
            If DA.GetDataTree(i, branch) AndAlso branch IsNot Nothing Then
                tree.MergeStructure(branch)
            End If
        Next
        DA.SetDataTree(0, tree)
    End Sub

#Region "IGH_VariableParameterComponent"
    Private Sub ParamSourcesChanged(sender As Object, e As GH_ParamServerEventArgs)
        ' A new input is added only when the change is on the last input and leaves it with at
        ' least one source. With D1 and D2, wiring D2 appends D3, while wiring D1 adds nothing.
        If e.ParameterSide = GH_ParameterSide.Input AndAlso e.ParameterIndex = Params.Input.Count - 1 AndAlso e.Parameter.SourceCount > 0 Then
            ' The new input is created at index Input.Count, which places it after the current
            ' last input.
            Dim param As IGH_Param = CreateParameter(GH_ParameterSide.Input, Me.Params.Input.Count)
            Params.RegisterInputParam(param)
            VariableParameterMaintenance()
            ' OnParametersChanged tells the host that the parameter layout changed, after the
            ' inputs have been renamed.
            Params.OnParametersChanged()
        End If
    End Sub
    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        If side = GH_ParameterSide.Input Then Return True
        Return False
    End Function
    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        If side = GH_ParameterSide.Output Then Return False
        ' Removal is refused once only one input is left, so at least one input always remains.
        If Params.Input.Count > 1 Then Return True
        Return False
    End Function
    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        Return New Param_GenericObject
    End Function
    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        Return True
    End Function
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
        For i As Integer = 0 To Params.Input.Count - 1
            ' Names are 1-based: index 0 is "数据1"/"D1", and index 2 is "数据3"/"D3".
            Params.Input(i).Name = String.Format("数据{0}", i + 1)
            Params.Input(i).NickName = String.Format("D{0}", i + 1)
            Params.Input(i).Description = String.Format("数据流{0}", i + 1)
            Params.Input(i).Optional = True
            CType(Params.Input(i), IGH_ActiveObject).MutableNickName = False
            Params.Input(i).Access = GH_ParamAccess.tree
        Next
    End Sub
#End Region

End Class

End Namespace
