' Picks items from lists by integer index, with optional wrapping, and can also return
' neighbouring items through extra outputs placed before or after a central output. `m_baseIndex`
' marks that central output: output j returns the item at index + (j - m_baseIndex). The
' variable-parameter methods keep this index correct as outputs are added or removed, and Read
' rebuilds it when loading. BeforeSolveInstance inspects the input shapes once per solution and
' may pick a bulk mode. In that mode SolveInstance builds whole output trees through
' SelectItemsFromList and AssignOutputs instead of solving item by item.
Imports System.Collections.Generic
Imports Rhino.Geometry

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters

Namespace ArrayComponents
    Public Class Component_ListItemVariable
        Inherits GH_Component
        Implements IGH_VariableParameterComponent, IGH_InitCodeAware

        ''' <summary>
        ''' Describes how list branches pair with index branches when the bulk path is used; None
        ''' means the ordinary per-iteration solve.
        ''' </summary>
        Private Enum ItemOptimization As Integer
            None = 0
            OneDataList_ManyIndexLists = 1
            ManyDataLists_OneIndexList = 2
            ManyDataLists_ManyIndexLists = 3
        End Enum

        ''' <summary>
        ''' Describes where ResolveWrapValue finds the wrap flag for each index.
        ''' </summary>
        Private Enum WrapOptimization As Integer
            None = 0
            SingleValue = 1
            SingleList = 2
            MatchingTree = 3
        End Enum

        Private _itemOptimization As ItemOptimization = ItemOptimization.None
        Private _wrapOptimization As WrapOptimization = WrapOptimization.None
        ''' <summary>
        ''' Holds wrap values for SingleValue (one entry) and SingleList (the whole branch). It
        ''' stays empty for MatchingTree, which reads the wrap input directly.
        ''' </summary>
        Private ReadOnly _wrapLookup As New List(Of GH_Boolean)

        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            ' Init code applies to input 1, the index input.
            MyBase.AssignInitCodeToInputParameter(1, code)
        End Sub


        Public Sub New()
            MyBase.New("列项", "项", "从列表中检索特定项。", "集合", "列表")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddGenericParameter("列表", "L", "基准列表", GH_ParamAccess.list)
            pManager.AddIntegerParameter("索引", "i", "项索引", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("换行", "W", "使用列表边界来换行索引", GH_ParamAccess.item, True)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("项", "i", "第i项", GH_ParamAccess.item)
            Me.VariableParameterMaintenance()
        End Sub

        Protected Overrides Sub BeforeSolveInstance()
            ' State is reset every solution, so an earlier bulk choice never carries over when the
            ' inputs change shape.
            _itemOptimization = ItemOptimization.None
            _wrapOptimization = WrapOptimization.None
            _wrapLookup.Clear()

            ' Bulk mode is only considered when there are at least 50 index values. Smaller inputs
            ' always go through the normal solve.
            If Me.Params.Input.Item(1).VolatileData.DataCount < 50 Then Return

            Dim listPathCount = Me.Params.Input.Item(0).VolatileData.PathCount
            Dim indexPathCount = Me.Params.Input.Item(1).VolatileData.PathCount
            Dim wrapPathCount = Me.Params.Input.Item(2).VolatileData.PathCount

            If Me.Params.Input.Item(2).VolatileData.DataCount = 1 Then

                ' A single wrap value that is not a GH_Boolean leaves both modes None, so the
                ' normal solve handles it.
                Dim wrap = TryCast(Me.Params.Input.Item(2).VolatileData.Branch(0).Item(0), GH_Boolean)
                If wrap Is Nothing Then
                    Return
                End If

                _wrapLookup.Add(wrap)
                _wrapOptimization = WrapOptimization.SingleValue

            ElseIf wrapPathCount = 1 Then

                _wrapLookup.AddRange(DirectCast(Me.Params.Input.Item(2).VolatileData.Branch(0), List(Of GH_Boolean)))
                _wrapOptimization = WrapOptimization.SingleList

            ElseIf wrapPathCount = indexPathCount Then

                ' MatchingTree only needs the wrap tree to have as many branches as the index
                ' tree. Branches are later matched by position.
                _wrapOptimization = WrapOptimization.MatchingTree

            Else

                Return

            End If

            ' With one data list, every index branch reads from that same list. Wrap handling has
            ' already been chosen above.
            If listPathCount = 1 Then

                _itemOptimization = ItemOptimization.OneDataList_ManyIndexLists

            ElseIf listPathCount > 1 AndAlso indexPathCount = 1 Then

                _itemOptimization = ItemOptimization.ManyDataLists_OneIndexList

            ElseIf listPathCount = indexPathCount Then

                _itemOptimization = ItemOptimization.ManyDataLists_ManyIndexLists

            Else

                ' If the branch counts cannot be paired, the wrap setup is undone as well, so the
                ' normal solve runs unchanged.
                _itemOptimization = ItemOptimization.None
                _wrapOptimization = WrapOptimization.None
                _wrapLookup.Clear()

            End If
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

            ' In bulk mode the helpers fill the output parameters' data directly, across all
            ' branches at once.
            If _itemOptimization <> ItemOptimization.None Then

                'Omit input disabling logic
                DA.DisableGapLogic()

                ' Iterations after the first return at once, since the full result is already
                ' written.
                If DA.Iteration > 1 Then
                    Return
                End If

                Select Case _itemOptimization

                    Case ItemOptimization.OneDataList_ManyIndexLists

                        Solve_OneDataList_ManyIndexLists()

                    Case ItemOptimization.ManyDataLists_OneIndexList

                        Solve_ManyDataLists_OneIndexList()

                    Case ItemOptimization.ManyDataLists_ManyIndexLists

                        Solve_ManyDataLists_ManyIndexLists()

                End Select

                'Prevent auto solution on parameter data collection
                DA.AbortComponentSolution()
                Return
            End If

            Dim index As Integer = 0
            Dim wrap As Boolean = False

            If Not DA.GetData(Of Integer)(1, index) Then Return
            If Not DA.GetData(Of Boolean)(2, wrap) Then Return

            Dim list As New List(Of IGH_Goo)

            If Not DA.GetDataList(Of IGH_Goo)(0, list) Then Return
            ' An empty list produces no output and no message.
            If list.Count = 0 Then Return

            For i = 0 To Me.Params.Output.Count - 1

                ' Offsets each output relative to the base one. With three outputs, m_baseIndex 1
                ' and index 5, outputs 0, 1 and 2 get items 4, 5 and 6.
                Dim k = index + (i - m_baseIndex)

                If wrap Then
                    ' Wrapping uses the list length as the modulus. The bounds checks below still
                    ' run whether or not wrapping is on.
                    k = GH_MathUtil.WrapInteger(k, list.Count)
                End If

                If k < 0 Then

                    ' Errors are raised only for the base output. Out-of-range neighbour outputs
                    ' are just left empty.
                    If i = m_baseIndex Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的索引太小。")

                ElseIf k >= list.Count Then

                    If i = m_baseIndex Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的索引太大。")

                Else

                    DA.SetData(i, list.Item(k))

                End If

            Next
        End Sub

        ''' <summary>
        ''' Finds the wrap flag for item itemIndex of index branch pathIndex. It returns False when
        ''' no usable value exists, and the caller then appends Nothing.
        ''' </summary>
        Private Function ResolveWrapValue(ByVal pathIndex As Integer, ByVal itemIndex As Integer, ByRef wrapValue As Boolean) As Boolean

            Select Case _wrapOptimization

                Case WrapOptimization.SingleValue

                    wrapValue = _wrapLookup.Item(0).Value
                    Return True

                Case WrapOptimization.SingleList

                    If itemIndex < 0 Then Return False
                    ' A short wrap list is padded by repeating its last value. With two wrap
                    ' values and five indices, indices 2 to 4 use the second value.
                    If itemIndex >= _wrapLookup.Count Then itemIndex = _wrapLookup.Count - 1

                    If _wrapLookup.Item(itemIndex) Is Nothing Then
                        Return False
                    End If

                    wrapValue = _wrapLookup.Item(itemIndex).Value
                    Return True

                Case WrapOptimization.MatchingTree

                    Dim br = Me.Params.Input.Item(2).VolatileData

                    If pathIndex < 0 Then Return False
                    If pathIndex >= br.PathCount Then Return False
                    If itemIndex < 0 Then Return False

                    ' The same last-value padding is applied within the matching wrap branch.
                    If itemIndex >= br.Branch(pathIndex).Count Then
                        itemIndex = br.Branch(pathIndex).Count - 1
                    End If

                    Dim wrap = br.Branch(pathIndex).Item(itemIndex)
                    If wrap Is Nothing Then
                        Return False
                    End If

                    wrapValue = DirectCast(wrap, GH_Boolean).Value
                    Return True

                Case Else

                    Return False

            End Select

        End Function

        Private Sub SelectItemsFromList(ByVal list As List(Of IGH_Goo), ByVal indices As List(Of GH_Integer), ByVal path As GH_Path, ByVal pathIndex As Integer, ByVal trees As List(Of GH_Structure(Of IGH_Goo)))

            ' Each output gets the branch even when the index branch is empty, so output trees
            ' keep the input's branch structure.
            For Each tree In trees
                tree.EnsurePath(path)
            Next

            For i = 0 To indices.Count - 1

                ' Every index, including a null one, appends exactly one entry to each output
                ' tree, so items stay aligned across outputs.
                If indices.Item(i) Is Nothing Then
                    For Each tree In trees
                        tree.Append(Nothing, path)
                    Next
                    Continue For
                End If

                Dim index = indices.Item(i).Value

                Dim wrap = False

                If Not ResolveWrapValue(pathIndex, i, wrap) Then
                    For Each tree In trees
                        tree.Append(Nothing, path)
                    Next
                    Continue For
                End If

                For j = 0 To trees.Count - 1

                    ' This uses the same base-relative offset as the normal solve, but
                    ' out-of-range results become null entries instead of runtime errors.
                    Dim k = index + (j - m_baseIndex)

                    If wrap Then
                        k = GH_MathUtil.WrapInteger(k, list.Count)
                    End If

                    If k < 0 Then

                        trees.Item(j).Append(Nothing, path)

                    ElseIf k >= list.Count Then

                        trees.Item(j).Append(Nothing, path)

                    Else

                        trees.Item(j).Append(list.Item(k), path)

                    End If

                Next
            Next


        End Sub

        ''' <summary>
        ''' Replaces each output's data with the matching built tree. outTrees must have one tree
        ''' per output, in output order.
        ''' </summary>
        Private Sub AssignOutputs(ByVal outTrees As List(Of GH_Structure(Of IGH_Goo)))

            For i = 0 To outTrees.Count - 1
                Dim tree = DirectCast(Me.Params.Output.Item(i).VolatileData, GH_Structure(Of IGH_Goo))
                tree.Clear()
                tree.MergeStructure(outTrees(i))
            Next

        End Sub

        Private Sub Solve_OneDataList_ManyIndexLists()

            Dim outTrees As New List(Of GH_Structure(Of IGH_Goo))(Me.Params.Output.Count)
            For i = 0 To Me.Params.Output.Count - 1
                outTrees.Add(New GH_Structure(Of IGH_Goo))
            Next

            ' Every index branch draws from this single list, and the output uses the index tree's
            ' paths.
            Dim list = DirectCast(Me.Params.Input.Item(0).VolatileData.Branch(0), List(Of IGH_Goo))
            Dim indices = DirectCast(Me.Params.Input.Item(1).VolatileData, GH_Structure(Of GH_Integer))

            For i = 0 To indices.PathCount - 1

                Dim path = indices.Path(i)
                Dim br = indices.Branches.Item(i)

                SelectItemsFromList(list, br, path, i, outTrees)

            Next

            AssignOutputs(outTrees)

        End Sub

        Private Sub Solve_ManyDataLists_OneIndexList()

            Dim outTrees As New List(Of GH_Structure(Of IGH_Goo))(Me.Params.Output.Count)
            For i = 0 To Me.Params.Output.Count - 1
                outTrees.Add(New GH_Structure(Of IGH_Goo))
            Next

            Dim tree = DirectCast(Me.Params.Input.Item(0).VolatileData, GH_Structure(Of IGH_Goo))
            Dim br = DirectCast(Me.Params.Input.Item(1).VolatileData.Branch(0), List(Of GH_Integer))

            For i = 0 To tree.PathCount - 1

                Dim li = tree.Branches.Item(i)
                Dim path = tree.Path(i)

                ' pathIndex is 0 because there is only one index branch. A MatchingTree wrap
                ' therefore reads the first wrap branch.
                SelectItemsFromList(li, br, path, 0, outTrees)

            Next

            AssignOutputs(outTrees)

        End Sub

        Private Sub Solve_ManyDataLists_ManyIndexLists()

            Dim outTrees As New List(Of GH_Structure(Of IGH_Goo))(Me.Params.Output.Count)
            For i = 0 To Me.Params.Output.Count - 1
                outTrees.Add(New GH_Structure(Of IGH_Goo))
            Next

            Dim itemTree = DirectCast(Me.Params.Input.Item(0).VolatileData, GH_Structure(Of IGH_Goo))
            Dim indexTree = DirectCast(Me.Params.Input.Item(1).VolatileData, GH_Structure(Of GH_Integer))

            For i = 0 To itemTree.PathCount - 1

                Dim li = itemTree.Branches.Item(i)
                ' Index branches are paired with list branches by position, not by path, and the
                ' output uses the list's paths.
                Dim br = indexTree.Branches.Item(i)
                Dim path = itemTree.Path(i)

                SelectItemsFromList(li, br, path, i, outTrees)

            Next

            AssignOutputs(outTrees)

        End Sub

#Region "Class Properties"
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
            Get
                Return My.Resources.ListIndex_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{59DAF374-BC21-4A5E-8282-5504FB7AE9AE}")
            End Get
        End Property

#End Region

#Region "Variable Parameters"

        Private m_baseIndex As Integer = 0

        ''' <summary>
        ''' Outputs may only be added at either end, never between existing ones, so the neighbour
        ''' offsets stay contiguous.
        ''' </summary>
        Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter

            If side = GH_ParameterSide.Input Then Return False

            If index = 0 Then Return True
            If index = Me.Params.Output.Count Then Return True

            Return False
        End Function

        Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter

            If side = GH_ParameterSide.Input Then Return False
            ' The base output can never be removed, because it carries the main item.
            If index = m_baseIndex Then Return False

            If index = 0 Then Return True
            If index = Me.Params.Output.Count - 1 Then Return True

            Return False
        End Function

        Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            ' Inserting at or before the base shifts it right. With base 0, inserting at 0 makes
            ' the base 1.
            If index <= m_baseIndex Then m_baseIndex += 1
            Return New Param_GenericObject
        End Function

        Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            ' Refusing index = m_baseIndex mirrors CanRemoveParameter. Removing an output earlier
            ' in the list shifts the base left.
            If index = m_baseIndex Then
                Return False
            ElseIf index < m_baseIndex Then
                m_baseIndex -= 1
            End If
            Return True
        End Function

        ''' <summary>
        ''' Renames outputs by their distance from the base. With five outputs and base 2, outputs 1
        ''' and 0 become -1 and -2, and outputs 3 and 4 become +1 and +2.
        ''' </summary>
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For Each p As IGH_Param In Me.Params.Output
                ' Outputs are forced to item access with fixed nicknames, since the names encode
                ' each output's offset.
                p.MutableNickName = False
                p.Access = GH_ParamAccess.item
            Next

            Me.Params.Output.Item(m_baseIndex).Name = "项"
            Me.Params.Output.Item(m_baseIndex).NickName = "i"
            Me.Params.Output.Item(m_baseIndex).Description = "第i项"

            Dim index = 0

            For i = m_baseIndex - 1 To 0 Step -1
                index += 1
                Me.Params.Output.Item(i).Name = String.Format("项-{0}", index)
                Me.Params.Output.Item(i).NickName = String.Format("-{0}", index)
                Me.Params.Output.Item(i).Description = String.Format("第i-{0}项", index)
            Next

            index = 0

            For i = m_baseIndex + 1 To Me.Params.Output.Count - 1
                index += 1
                Me.Params.Output.Item(i).Name = String.Format("项+{0}", index)
                Me.Params.Output.Item(i).NickName = String.Format("+{0}", index)
                Me.Params.Output.Item(i).Description = String.Format("第i+{0}项", index)
            Next

        End Sub
#End Region

#Region "(De)serialisation"


        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetInt32("BaseOutputIndex", m_baseIndex)
            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Base data is read first so the output parameters exist before m_baseIndex is checked
            ' against their count.
            If Not MyBase.Read(reader) Then Return False

            m_baseIndex = -1
            reader.TryGetInt32("BaseOutputIndex", m_baseIndex)

            ' If the stored base is missing or out of range, the output still named as the base
            ' output is used instead.
            If m_baseIndex < 0 OrElse m_baseIndex >= Me.Params.Output.Count Then
                For i = 0 To Me.Params.Output.Count - 1
                    Dim p = Me.Params.Output(i)
                    If p.Name = "项" OrElse p.NickName = "i" Then
                        m_baseIndex = i
                        Exit For
                    End If
                Next
            End If

            If m_baseIndex < 0 OrElse m_baseIndex >= Me.Params.Output.Count Then
                ' As a last resort the middle output is chosen. Convert.ToInt32 rounds half to
                ' even, so four outputs give 2 and two outputs give 0.
                m_baseIndex = Convert.ToInt32(0.5 * (Me.Params.Output.Count - 1))
            End If

            Me.VariableParameterMaintenance()
            Return True
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Replaces the older list item component, identified by UpgradeFrom, with this variable-output
    ''' one when older files are opened.
    ''' </summary>
    Public Class Upgrader_ListItem
        Implements IGH_UpgradeObject

        Public ReadOnly Property UpgradeFrom() As System.Guid Implements IGH_UpgradeObject.UpgradeFrom
            Get
                Return New Guid("{285DDD8A-5398-4a3e-B3C2-361025711A51}")
            End Get
        End Property
        Public ReadOnly Property UpgradeTo() As System.Guid Implements IGH_UpgradeObject.UpgradeTo
            Get
                Return New Guid("{59DAF374-BC21-4A5E-8282-5504FB7AE9AE}")
            End Get
        End Property
        Public ReadOnly Property Version() As System.DateTime Implements IGH_UpgradeObject.Version
            Get
                Return New DateTime(2013, 3, 28, 17, 43, 0)
            End Get
        End Property

        Public Function Upgrade(ByVal target As IGH_DocumentObject, ByVal document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade

            Dim component As Grasshopper.Kernel.IGH_Component = TryCast(target, IGH_Component)
            ' Targets that are not components cannot be swapped and yield Nothing.
            If component Is Nothing Then Return Nothing

            Dim newComponent As New Component_ListItemVariable()
            ' SwapComponents moves the old component's parameters and connections onto the new
            ' instance.
            GH_UpgradeUtil.SwapComponents(component, DirectCast(newComponent, IGH_Component))

            Return newComponent
        End Function

    End Class


End Namespace
