Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    ''' <summary>
    ''' Returns one item from the branch at path P, with optional index wrapping.
    ''' </summary>
    Public Class Component_TreeItem
        Inherits GH_Component

        ''' <summary>
        ''' The base constructor receives the name, nickname, description, category and subcategory,
        ''' in that order, which Grasshopper uses to label and place the component.
        ''' </summary>
        Public Sub New()
            MyBase.New("树项", "项", "从数据树中检索特定项。", "集合", "树")
        End Sub

        ''' <summary>
        ''' SolveInstance reads the inputs by position (0 tree, 1 path, 2 index, 3 wrap), so
        ''' reordering these registrations would break it.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            ' Tree access hands SolveInstance the whole structure in one call instead of one
            ' branch at a time, so any branch can be looked up by path.
            pManager.AddGenericParameter("树", "T", "数据树", GH_ParamAccess.tree)
            pManager.AddPathParameter("路径", "P", "数据树分枝索引", GH_ParamAccess.item)
            pManager.AddIntegerParameter("索引", "i", "项索引", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("换行", "W", "使用列表边界来换行索引", GH_ParamAccess.item, True)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("元素", "E", "在{P:i'}处的项", GH_ParamAccess.item)
        End Sub

        ''' <summary>
        ''' Reads all four inputs, checks the path exists, optionally wraps the index, bounds-checks
        ''' it and outputs one item; any failed read returns early with no output.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim tree As GH_Structure(Of IGH_Goo) = Nothing
            If Not DA.GetDataTree(Of IGH_Goo)(0, tree) Then Return

            Dim path As GH_StructurePath = Nothing
            Dim index As GH_Integer = Nothing
            Dim wrap As GH_Boolean = Nothing

            If Not DA.GetData(Of GH_StructurePath)(1, path) Then Return
            If Not DA.GetData(Of GH_Integer)(2, index) Then Return
            If Not DA.GetData(Of GH_Boolean)(3, wrap) Then Return

            ' A path missing from the tree gives a warning and no output.
            If Not tree.PathExists(path.Value) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("路径{0}不存在于此树中", path.Value))
                Return
            End If

            ' The branch is the list of items stored under the requested path.
            Dim list = tree.Branch(path.Value)

            If wrap.Value Then
                ' With wrapping on, the index is remapped into the branch. For example, index 7 in
                ' a branch of 5 items becomes 2.
                index = New GH_Integer(GH_MathUtil.WrapInteger(index.Value, list.Count))
            End If


            ' Without wrapping, an out-of-range index is an error and gives no output.
            If index.Value < 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的索引太小，无可能的解")
                Return
            ElseIf index.Value >= list.Count Then
                ' An empty branch reaches this check with a count of 0, so a non-negative index
                ' fails here as too large.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提供的索引太大，无可能的解")
                Return
            End If

            ' The checks above keep the index within 0 to Count - 1, so this lookup cannot go out
            ' of range.
            DA.SetData(0, list(index.Value))
        End Sub

#Region "Class Properties"
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' The two exposure flags are combined with Or so that both apply at once.
                Return GH_Exposure.obscure Or GH_Exposure.senary
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
            Get
                Return My.Resources.DataTreeItem_24x24
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Grasshopper identifies the component in saved documents by this fixed GUID, so
                ' changing it stops existing files from finding it.
                Return New Guid("{C1EC65A3-BDA4-4fad-87D0-EDF86ED9D81C}")
            End Get
        End Property


        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                ' The longer help text is the short Description followed by an explanation of
                ' indexing and wrapping.
                Return Description & "列表中的元素由其索引标识。第一个元素存储在索引0，第二个元素存储在索引1，依此类推。该电池允许你通过索引从列表中提取单个项。若换行为true，那么索引总是被重新映射(平铺)在索引的有效范围内。"
            End Get
        End Property
#End Region

    End Class
End Namespace
