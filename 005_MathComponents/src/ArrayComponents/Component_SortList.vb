' Sorts a numeric key list and reorders every optional value list in step with it, so item n of
' each value list follows key n to its new position. SolveInstance reads the key once, hands an
' array copy of it to SortList for each value input, then sorts the key itself and writes it to
' output 0. Inputs and outputs are kept as matching pairs by index. The variable-parameter members
' add or remove a value input together with its output, and RepairParameterMatching and
' VariableParameterMaintenance restore equal counts and copy names, nicknames and descriptions
' from each input to its output.
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports System.Linq
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.GUI.Canvas
Imports Rhino.Geometry

Namespace ArrayComponents
Public Class Component_SortList : Inherits GH_Component
    Implements IGH_VariableParameterComponent
    Public Sub New()
        MyBase.New("排序列表", "Sort", "排序数字键值列表。", "集合", "列表")
        ' Subscribes once per instance so that ParamObjectChanged can mirror nickname edits on
        ' either side for as long as the component lives.
        AddHandler Params.ParameterChanged, New GH_ComponentParamServer.ParameterChangedEventHandler(AddressOf ParamObjectChanged)
    End Sub

#Region "Parameter Registration"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("键值", "K", "可排序键值列表", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "(可选)要同步排序的值列表", GH_ParamAccess.list)
        ' Only the first value input is registered here. Further value inputs are added at runtime
        ' through CreateParameter, and each one must have a matching output at the same index.
        pManager.Param(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("键值", "K", "已排序的键值", GH_ParamAccess.list)
        pManager.AddGenericParameter("值A", "A", "A中已同步排序的值", GH_ParamAccess.list)
    End Sub
#End Region

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Dim key As New Generic.List(Of Double)

        ' If the key input yields no data, no output is set. An empty key list also exits before
        ' any value list is touched.
        If (DA.GetDataList(0, key)) Then

            If key.Count = 0 Then Exit Sub

            ' Index 0 is the key, so value inputs start at 1, and output i receives the sorted
            ' form of input i.
            For i As Integer = 1 To Params.Input.Count - 1
                Dim list As New List(Of IGH_Goo)
                DA.GetDataList(i, list)

                ' An unconnected or empty value input clears its output instead of reporting a
                ' length error.
                If list.Count = 0 Then
                    DA.SetDataList(i, Nothing)
                Else
                    ' key.ToArray gives each call a fresh array built from the still-unsorted key
                    ' list, so every value list is paired with the original key order.
                    SortList(DA, key.ToArray, list, i)
                End If
            Next

            'finally, sort the key
            key.Sort()
            ' The key is sorted only after all value lists are done. Sorting it first would pair
            ' the values with a key that has already been reordered.
            DA.SetDataList(0, key)

        End If
    End Sub

    ''' <summary>
    ''' Reorders one value list by the key and writes it to output idx. Array.Sort with two arrays
    ''' moves the items exactly as it moves the keys, so key {3,1,2} with values {x,y,z} yields
    ''' {y,z,x}. Array.Sort is not stable, so values with equal keys may end up in any relative
    ''' order.
    ''' </summary>
    Protected Sub SortList(ByVal DA As IGH_DataAccess, ByVal key() As Double, ByVal values As List(Of IGH_Goo), ByVal idx As Integer)
        ' Sorting needs one value per key. On a mismatch the component shows an error and clears
        ' this output, while the other value lists are still sorted.
        If key.Length <> values.Count Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "键键和值列表的长度不同，同步排序是不可能的")
            DA.SetDataList(idx, Nothing)
        Else
            Dim deref_key(key.Length - 1) As Double
            ' The sort rearranges its key array in place, so it works on a copy and leaves the
            ' caller's array in the original order.
            Array.Copy(key, deref_key, key.Length)

            'then sort
            Dim values_arr() As IGH_Goo = values.ToArray
            Array.Sort(deref_key, values_arr)

            'set the result
            DA.SetDataList(idx, values_arr)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Sort_24x24
        End Get
    End Property

    ''' <summary>
    ''' Saved files and both upgrade objects refer to the component by this GUID.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{6F93D366-919F-4dda-A35E-BA03DD62799B}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            ' The help text is the base description followed by an HTML-formatted explanation and
            ' worked example.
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

#Region "Component parameter match with Variable Parameter"
    ''' <summary>
    ''' Keeps the nicknames of value input i and output i identical. A plain nickname change is
    ''' copied to the opposite side. An accepted nickname also reruns VariableParameterMaintenance,
    ''' which rebuilds Name and Description from it. The key pair at index 0 is exempt from plain
    ''' nickname syncing, so its input and output nicknames may differ.
    ''' </summary>
    Private Sub ParamObjectChanged(ByVal sender As Object, ByVal e As GH_ParamServerEventArgs)
        Select Case e.OriginalArguments.Type
            Case GH_ObjectEventType.NickName

                'we don't want to synchronise nick names for the value list
                If e.ParameterIndex = 0 Then Return

                ' Counts are repaired first so that Params.Output(e.ParameterIndex) exists when
                ' the nickname is copied.
                RepairParameterMatching()
                Select Case e.ParameterSide
                    Case GH_ParameterSide.Input
                        Params.Output(e.ParameterIndex).NickName = Params.Input(e.ParameterIndex).NickName
                    Case GH_ParameterSide.Output
                        Params.Input(e.ParameterIndex).NickName = Params.Output(e.ParameterIndex).NickName
                End Select
            Case GH_ObjectEventType.NickNameAccepted
                If e.ParameterIndex <> 0 Then
                    RepairParameterMatching()
                    Select Case e.ParameterSide
                        Case GH_ParameterSide.Input
                            Params.Output(e.ParameterIndex).NickName = Params.Input(e.ParameterIndex).NickName
                        Case GH_ParameterSide.Output
                            Params.Input(e.ParameterIndex).NickName = Params.Output(e.ParameterIndex).NickName
                    End Select

                    VariableParameterMaintenance()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Value inputs may be inserted anywhere except before the key. Outputs are never inserted
    ''' directly; they are only added as companions in CreateParameter.
    ''' </summary>
    Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        If side = GH_ParameterSide.Output Then Return False
        If index = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Removal is allowed only on inputs, never for the key, and never when only the key and one
    ''' value input remain.
    ''' </summary>
    Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        If side = GH_ParameterSide.Output Then Return False
        If Params.Input.Count <= 2 Then Return False
        If index = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the new input after inserting a generic output at the same index, so positions still
    ''' match. The blank nickname makes VariableParameterMaintenance invent an unused letter.
    ''' </summary>
    Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        'it is sufficient to change only the nickname - VariableParameterMaintenance will fix the rest
        Dim param = New Param_GenericObject
        'We MUST register the output before we create the input param.
        Params.RegisterOutputParam(param, index)
        Return New Param_GenericObject With {.NickName = String.Empty}
    End Function

    ''' <summary>
    ''' Drops the output paired with the input being removed. Returning True lets the input itself
    ''' be deleted.
    ''' </summary>
    Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        Params.UnregisterOutputParameter(Params.Output(index))
        Return True
    End Function


    ''' <summary>
    ''' Normalises each value input (letter nickname, name "值" plus nickname, list access, optional)
    ''' and then mirrors name and nickname onto the output at the same index.
    ''' RepairParameterMatching calls back into this method, but only after the counts are equal, so
    ''' the two methods cannot call each other endlessly.
    ''' </summary>
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance

        'set/validate the input params
        For i = 1 To Params.Input.Count - 1

            'ensure input param has default values set
            Dim in_param As IGH_Param = Params.Input(i)
            ' InventUniqueNickname picks from the alphabet a nickname that is not already used
            ' among the inputs.
            If in_param.NickName = String.Empty Then in_param.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Params.Input)
            in_param.Name = String.Format("值{0}", in_param.NickName)
            in_param.Description = "(可选)要同步排序的值列表"
            in_param.Access = GH_ParamAccess.list
            in_param.Optional = True
        Next

        'if we are not matched re-match params - NB. We are redoing the checks here to get past cross-threaded shared variables problem
        If Params.Output.Count <> Params.Input.Count Then RepairParameterMatching()

        'set/validate the output params
        For i = 1 To Params.Input.Count - 1

            'match up names and data
            Dim in_param As IGH_Param = Params.Input(i)
            ' Params.Output(i) is valid here because the counts were matched just above.
            Dim out_param As IGH_Param = Params.Output(i)

            out_param.Name = in_param.Name
            out_param.NickName = in_param.NickName
            out_param.Description = String.Format("{0}中已同步排序的值", out_param.NickName)
            out_param.Access = GH_ParamAccess.list
        Next
    End Sub
#End Region

#Region "Rematch parameters function"
    ''' <summary>
    ''' Appends generic outputs, or removes the last ones, until the output count equals the input
    ''' count, then renormalises all pairs. With 4 inputs and 2 outputs, two outputs are appended.
    ''' With 2 inputs and 3 outputs, the last output is removed.
    ''' </summary>
    Private Sub RepairParameterMatching()
        If Params.Output.Count <> Params.Input.Count Then
            Do
                If Params.Output.Count = Params.Input.Count Then Exit Do

                If Params.Output.Count < Params.Input.Count Then
                    Params.RegisterOutputParam(New Param_GenericObject)

                Else
                    Params.UnregisterOutputParameter(Params.Output(Params.Output.Count - 1))

                End If
            Loop
            'set/validate variable params
            VariableParameterMaintenance()
        End If
    End Sub
#End Region

End Class
End Namespace
