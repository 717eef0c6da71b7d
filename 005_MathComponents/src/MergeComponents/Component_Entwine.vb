' Grasshopper component that gathers any number of input trees into one output tree, with a menu
' toggle between two layouts. When flattening, each input becomes a single branch {0;i}; otherwise
' each input keeps its branches, with the input index i prepended to every path. The FlattenInputs
' setter updates the message and the input names, the menu item flips the flag with undo, and
' Write/Read store it in the document. Users can add or remove inputs, and every input is named
' after the path its data will land on.
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters

Namespace MergeComponents

Public Class Component_Entwine
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    Public Sub New()
        MyBase.New("纠缠", "纠缠", "摊平并合并一组数据流", "集合", "树")
        ' The setter returns early when the value is unchanged, and _flatten already starts True.
        ' Setting False and then True forces the setter to run, so the "摊平" message is shown.
        FlattenInputs = False
        FlattenInputs = True
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Entwine_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{C9785B8E-2F30-4f90-8EE3-CCA710F82402}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        ' The three starting inputs have empty names; VariableParameterMaintenance fills them in.
        pManager.AddGenericParameter("", "", "", GH_ParamAccess.tree)
        pManager.AddGenericParameter("", "", "", GH_ParamAccess.tree)
        pManager.AddGenericParameter("", "", "", GH_ParamAccess.tree)
        VariableParameterMaintenance()
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "已纠缠的结果", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
        Menu_AppendItem(menu, "摊平输入(&F)", AddressOf Menu_FlattenClicked, True, FlattenInputs).ToolTipText = "勾选后,全部输入数据会被摊平"
    End Sub

    Private Sub Menu_FlattenClicked(sender As Object, e As EventArgs)
        ' The undo record is taken before the flag changes, so undo goes back to the previous
        ' mode.
        RecordUndoEvent("摊平输入")
        FlattenInputs = Not FlattenInputs
        ' Expiring with a recompute makes the output switch to the new layout at once.
        ExpireSolution(True)
    End Sub

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
        writer.SetBoolean("FlattenInputs", FlattenInputs)
        Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
        ' When the key is absent, the mode falls back to flattening, the same default a new
        ' component has.
        FlattenInputs = True
        If reader.ItemExists("FlattenInputs") Then
            FlattenInputs = reader.GetBoolean("FlattenInputs")
        End If
        Return MyBase.Read(reader)
    End Function

    Private _flatten As Boolean = True
    Public Property FlattenInputs As Boolean
        Get
            Return _flatten
        End Get
        Set(value As Boolean)
            ' Message and input names change only when the flag actually changes value.
            If _flatten = value Then Return
            _flatten = value
            If _flatten Then
                Message = "摊平"
            Else
                Message = "升枝"
            End If
            VariableParameterMaintenance()
        End Set
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' All input trees are read whole in one pass, so later iterations do nothing.
        If DA.Iteration > 0 Then Return
        Dim target As New GH_Structure(Of IGH_Goo)
        If FlattenInputs Then
            'put data from all input trees into one tree, by flattening
            For i As Integer = 0 To Me.Params.Input.Count - 1
                Dim tree As GH_Structure(Of IGH_Goo) = Nothing
                ' An input for which GetDataTree fails adds no branch, so its {0;i} path is absent
                ' rather than empty.
                If DA.GetDataTree(i, tree) Then
                    ' Example: input 1 holding {0}:[a,b] and {1}:[c] becomes the single branch
                    ' {0;1}:[a,b,c].
                    target.AppendRange(tree.FlattenData, New GH_Path(0, i))
                End If
            Next
        Else
            'merge the different streams, while keeping them as separate branches
            For i As Integer = 0 To Me.Params.Input.Count - 1
                Dim tree As GH_Structure(Of IGH_Goo) = Nothing
                If DA.GetDataTree(i, tree) Then
                    For j As Integer = 0 To tree.PathCount - 1
                        Dim path As GH_Path = tree.Paths(j)
                        ' Prepending the input index keeps the streams apart. Path {2;3} from
                        ' input 1 becomes {1;2;3}, so equal paths from different inputs never
                        ' collide.
                        path = path.PrependElement(i)
                        Dim branch As List(Of IGH_Goo) = tree.Branches(j)
                        target.AppendRange(branch, path)
                    Next
                End If
            Next
        End If
        DA.SetDataTree(0, target)
    End Sub

#Region "IGH_VariableParameterComponent"
    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        If side = GH_ParameterSide.Output Then Return False
        Return True
    End Function
    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        If side = GH_ParameterSide.Output Then Return False
        ' Removal is refused once only one input is left, so at least one input always remains.
        If Params.Input.Count < 2 Then Return False
        Return True
    End Function
    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        Return New Param_GenericObject
    End Function
    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        Return True
    End Function
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
        For i As Integer = 0 To Me.Params.Input.Count - 1
            If FlattenInputs Then
                ' Doubled braces are literal braces in String.Format. Input 2 is named "分枝{0;2}"
                ' with nickname "{0;2}" in flatten mode, and "{2;x}" otherwise.
                Params.Input(i).Name = String.Format("分枝{{0;{0}}}", i)
                Params.Input(i).NickName = String.Format("{{0;{0}}}", i)
            Else
                Params.Input(i).Name = String.Format("分枝{{{0};x}}", i)
                Params.Input(i).NickName = String.Format("{{{0};x}}", i)
            End If
            Params.Input(i).Description = "要纠缠的数据"
            Params.Input(i).Optional = True
            ' Nicknames are locked because they show the output path, which the user must not
            ' rename.
            CType(Params.Input(i), IGH_ActiveObject).MutableNickName = False
            Params.Input(i).Access = GH_ParamAccess.tree
        Next
    End Sub
#End Region

End Class

End Namespace
