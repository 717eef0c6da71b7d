' Earlier sort component with a variable number of value inputs, built on the older
' IGH_VarParamComponent interface. SolveInstance reads the key as GH_Number items, turns missing
' items into NaN, sorts each non-empty value list against the unsorted key and then sorts the key
' itself. ParametersModified rebuilds the outputs after each input change so that output i mirrors
' value input i, and Component_SortListAttributes_OBSOLETE copies nicknames again at layout time.
' It is hidden, and Upgrade_SortList2 swaps existing instances for Component_SortList.
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports System.Linq
Imports Grasshopper.Kernel.Data
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Attributes
Namespace ArrayComponents
Public Class Component_SortList_OBSOLETE2
    Inherits GH_Component
    Implements IGH_VarParamComponent

    Sub New()
        MyBase.New("排序列表", "Sort", "排序数字键值列表。", "集合", "列表")
    End Sub

    ''' <summary>
    ''' The custom attributes copy input nicknames onto the outputs whenever the component is laid
    ''' out.
    ''' </summary>
    Public Overrides Sub CreateAttributes()
        m_attributes = New Component_SortListAttributes_OBSOLETE(Me)
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("键值", "K", "可排序键值列表", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "(可选)要同步排序的值列表", GH_ParamAccess.list)
        pManager.Param(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("列表", "L", "已排序的键值", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "A中已同步排序的值", GH_ParamAccess.list)
        ' The value output cannot be renamed by the user; its nickname is copied from the input
        ' instead.
        pManager.Param(1).MutableNickName = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim list As New List(Of GH_Number)

        If (DA.GetDataList(0, list)) Then

            ' An empty key list exits without writing any output.
            If list.Count = 0 Then Exit Sub

            ' Null key items become NaN. Array.Sort on doubles places NaN before all numbers, so
            ' key {2, null, 1} sorts to {NaN, 1, 2} and the value paired with the null item moves
            ' to the front.
            Dim dereflist(list.Count - 1) As Double

            For i = 0 To list.Count - 1
                If list(i) Is Nothing Then
                    dereflist(i) = Double.NaN
                Else
                    dereflist(i) = list(i).Value
                End If
            Next

            For i = 1 To Params.Input.Count - 1
                Dim objList As New List(Of IGH_Goo)
                DA.GetDataList(i, objList)

                ' Empty value lists are skipped, which leaves their outputs unset.
                If objList.Count > 0 Then
                    SortList(DA, dereflist, objList, i)
                End If
            Next

            'sort the key
            Array.Sort(dereflist)
            DA.SetDataList(0, dereflist)

        End If
    End Sub

    ''' <summary>
    ''' The value array is rearranged exactly as a copy of the key is sorted. A length mismatch only
    ''' adds an error, so that output stays empty while the other lists are still sorted.
    ''' </summary>
    Protected Sub SortList(ByVal DA As IGH_DataAccess, ByVal key() As Double, ByVal values As List(Of IGH_Goo), ByVal param_index As Integer)
        If key.Length <> values.Count Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "键键和值列表的长度不同，同步排序是不可能的")
        Else
            Dim deref_key(key.Length - 1) As Double
            ' Working on a copy keeps dereflist in its original order for the next value list.
            Array.Copy(key, deref_key, key.Length)

            'then sort
            Dim values_arr() As IGH_Goo = values.ToArray
            Array.Sort(deref_key, values_arr)

            'convert values_arr back to a list
            Dim sorted_values As New List(Of IGH_Goo)
            sorted_values.AddRange(values_arr)

            'set the result
            DA.SetDataList(param_index, sorted_values)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Sort_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{CACB2C64-61B5-46db-825D-C61D5D09CC08}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return MyBase.Description & _
            "要排序的事物必须首先能被比较。大多数类型的数据是不可比较的，数值和字符串几乎是唯一的例外。" & _
            "若你想排序其他类型的数据，比如曲线，你需要首先创建一个键值列表。<BR><BR>" & vbCrLf & _
            "假设我们想按长度对曲线列表进行排序。我们需要做的第一件事就是创建一个新的数值列表来表示每条曲线的长度：<BR><BR>" & vbCrLf & _
            "曲线={<i>L,XS,M,XXL,S,XL</i>}<BR>" & vbCrLf & _
            "长度={<i>25,1,10,65,3,40</i>}<BR><BR>" & vbCrLf & _
            "现在我们可以对数值进行排序，并同步对曲线进行排序：<BR><BR>" & vbCrLf & _
            "长度={<i>1,3,10,25,40,65</i>}<BR>" & vbCrLf & _
            "曲线={<i>XS,S,M,L,XL,XXL</i>}"
        End Get
    End Property

#Region "IGH_VarParamComponent Members"

    Public ReadOnly Property IsInputVariable() As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsInputVariable
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsOutputVariable() As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsOutputVariable
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only inputs after the key can be added or removed through the variable parameter manager.
    ''' </summary>
    Public Function IsVariableParam(ByVal e As GH_VarParamEventArgs) As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsVariableParam

        'outputs are not variable
        If e.Side = GH_VarParamSide.Output Then Return False
        'ignore key input
        If e.Index < 1 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the settings every value input must have. The name is derived from the current
    ''' nickname, so ParametersModified reapplies it after nicknames may have changed.
    ''' </summary>
    Private Sub FixParameterFields(ByVal param As IGH_Param)
        param.Optional = True
        param.Access = GH_ParamAccess.list 'current revision only accepts a list as values to sort :-?
        param.Name = String.Format("值{0}", param.NickName)
        param.Description = String.Format("(可选)要同步排序的值列表")
    End Sub

    ''' <summary>
    ''' New value inputs are generic, so a list of any data type can be sorted by the key.
    ''' </summary>
    Public Function ConstructVariable(ByVal e As GH_VarParamEventArgs) As Grasshopper.Kernel.IGH_Param Implements Grasshopper.Kernel.IGH_VarParamComponent.ConstructVariable
        'at the moment we only allow generic object params - can add other types later if required
        Dim var_param As New Param_GenericObject

        FixParameterFields(var_param)

        Return var_param
    End Function

    Public Sub ManagerConstructed(ByVal side As GH_VarParamSide, ByVal manager As Grasshopper.GUI.GH_VariableParameterManager) Implements Grasshopper.Kernel.IGH_VarParamComponent.ManagerConstructed
        ' Nicknames for added inputs are drawn from the capital letters.
        manager.NameConstructor = New GH_StringPattern("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 3)
    End Sub

    ''' <summary>
    ''' Rebuilds the outputs to match the inputs after an input change. For each value input, output
    ''' i is reused or appended and given the input's nickname, name and description. Surplus
    ''' outputs are then removed from the end. Wiring is recorded before these edits and restored
    ''' afterwards, and Grasshopper is notified only when outputs were added or removed.
    ''' </summary>
    Public Sub ParametersModified(ByVal side As GH_VarParamSide) Implements Grasshopper.Kernel.IGH_VarParamComponent.ParametersModified

        'only care about updating during inputs events
        If side = GH_VarParamSide.Input Then

            'during an input event we must update the corresponding output and sync the input/output params

            Dim outputs_changed As Boolean = False

            ' Records the current connections so that Params.Sync can restore them once the output
            ' list has been altered.
            Dim sync_input_output_sources As GH_ComponentParamServer.IGH_SyncObject = Params.EmitSyncObject

            For i = 1 To Params.Input.Count - 1

                'fix all parameters to ensure ghost values are removed
                FixParameterFields(Params.Input(i))

                Dim outparam As IGH_Param = Nothing

                ' A missing output is appended at the end, which keeps output indices in line with
                ' input indices.
                If i < Params.Output.Count Then

                    outparam = Params.Output(i)

                Else

                    'create and register new output param
                    outputs_changed = True

                    outparam = New Param_GenericObject
                    Params.Output.Add(outparam)

                End If

                outparam.NickName = Params.Input(i).NickName
                outparam.Name = String.Format("值{0}", outparam.NickName)
                outparam.Description = String.Format("{0}中已同步排序的值", outparam.NickName)
                outparam.MutableNickName = False
                outparam.Access = GH_ParamAccess.list
            Next

            'remove any extra old outputs
            For i = 1 To Params.Output.Count - Params.Input.Count
                ' The loop bound is evaluated once, so with 5 outputs and 3 inputs the loop runs
                ' twice and removes the last two outputs.
                outputs_changed = True
                Params.Output.RemoveAt(Params.Output.Count - 1)
            Next

            'sync output and input params
            Params.Sync(sync_input_output_sources)

            'notify grasshopper if there were any changes
            If outputs_changed Then
                Params.OnParametersChanged()
            End If

        End If

    End Sub

#End Region

End Class
End Namespace
