' Extracts a single branch from an input data tree by path and outputs it as a one-branch tree.
' SolveInstance copies the branch either under its original path or under a path built from the
' iteration number. The `m_maintainPaths` flag chooses between these two modes. It is toggled from
' the context menu, shown as the component message, and stored in the file, so these three places
' must stay in step.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms

Imports GH_IO.Serialization

Namespace ArrayComponents
    Public Class Component_TreeBranch
        Inherits GH_Component

        ''' <summary>
        ''' Chooses whether output keeps the requested path or is renumbered by iteration. It
        ''' defaults to True for new components, but Read resets it differently.
        ''' </summary>
        Private m_maintainPaths As Boolean = True

        Public Sub New()
            MyBase.New("树分枝", "分枝", "从数据树中检索特定分枝。", "集合", "树")
            ' Sets the message at construction so the current mode shows before any menu toggle or
            ' file read.
            UpdateMessage()
        End Sub

#Region "Class Properties"
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.obscure Or GH_Exposure.senary
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
            Get
                Return My.Resources.DataTreeBranch_24x24
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{3A710C1E-1809-4e19-8C15-82ADCE31CD62}")
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return Description & "列表中的元素由其索引标识。第一个元素存储在索引0，第二个元素存储在索引1，依此类推。该电池允许你通过索引从列表中提取单个项。若换行为true，那么索引总是被重新映射(平铺)在索引的有效范围内。"
            End Get
        End Property
#End Region

#Region "IO"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)

            pManager.AddGenericParameter("树", "T", "数据树", GH_ParamAccess.tree)
            pManager.AddPathParameter("路径", "P", "数据树分枝索引", GH_ParamAccess.item)

        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)

            pManager.AddGenericParameter("分枝", "B", "在{P}处的分枝", GH_ParamAccess.tree)

        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim tree As GH_Structure(Of IGH_Goo) = Nothing
            If Not DA.GetDataTree(Of IGH_Goo)(0, tree) Then Return

            Dim path As GH_Path = Nothing
            If Not DA.GetData(Of GH_Path)(1, path) Then Return

            Dim output As New GH_Structure(Of IGH_Goo)

            ' When paths are not kept the output path becomes {iteration}, so the third iteration
            ' writes to {2}.
            Dim outputPath As GH_Path = path

            If Not m_maintainPaths Then
                outputPath = New GH_Path(DA.Iteration)
            End If

            ' A missing path is a warning rather than an error. An empty branch is still created
            ' at the output path, so downstream components see one branch per iteration.
            If Not tree.PathExists(path) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("路径{0}不存在于此树中", path))
                output.EnsurePath(outputPath)
            Else
                ' Only the branch's items are appended, under outputPath. With maintain off, a
                ' request for {0;3} in the second iteration lands at {1}.
                output.AppendRange(tree.Branch(path), outputPath)
            End If

            DA.SetDataTree(0, output)
        End Sub


        Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
            ' The last argument checks the item when paths are maintained, so the menu mirrors the
            ' field.
            Dim menuItem As ToolStripMenuItem = GH_Component.Menu_AppendItem(menu, "保持路径(&M)", AddressOf Menu_MaintainPathClicked, True, m_maintainPaths)
            menuItem.ToolTipText = "勾选后，输出列表不会重新编号，而是保留其原始路径"
        End Sub

        Private Sub Menu_MaintainPathClicked(ByVal sender As Object, ByVal e As EventArgs)
            ' The undo record is taken before the flag flips so undo restores the previous mode.
            RecordUndoEvent("保持路径")
            m_maintainPaths = Not m_maintainPaths
            UpdateMessage()
            ' Expiring forces a recompute, because the output paths depend on the flag.
            ExpireSolution(True)
        End Sub

        Private Sub UpdateMessage()
            If m_maintainPaths Then
                Message = "保持"
            Else
                Message = "重编号"
            End If
        End Sub

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetBoolean("MaintainPaths", m_maintainPaths)
            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            m_maintainPaths = False
            ' Because the field is set to False first, a file lacking the key loads in renumber
            ' mode, not the constructor's True default.
            reader.TryGetBoolean("MaintainPaths", m_maintainPaths)
            UpdateMessage()
            Return MyBase.Read(reader)
        End Function

#End Region

    End Class
End Namespace
