' Performs the same weaving as Component_Weave, but is built on IGH_VarParamComponent instead of
' IGH_VariableParameterComponent and is hidden from the toolbar. Each pass over an integer pattern
' pulls the next item of every referenced stream, until a pass yields nothing. The NullGaps flag
' chooses between null placeholders and skipping. FixParameterFields names the stream inputs, both
' when the manager constructs a new input and after user edits, so nicknames stay equal to pattern
' indices. Its component id is the one Upgrade_WeaveComponent maps onto Component_Weave.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    Public Class Component_Weave_OBSOLETE
        Inherits GH_Component
        Implements IGH_VarParamComponent

        ''' <summary>
        ''' Backing field for NullGaps; it stays false unless it is set from the menu or read from a
        ''' file.
        ''' </summary>
        Protected m_nullGaps As Boolean = False
        Public Sub New()
            MyBase.New("编织", "编织", "Weave a set of input streams using a custom pattern.", "集合", "列表")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddIntegerParameter("模式", "P", "输入索引的编织模式", GH_ParamAccess.list)
            pManager.AddGenericParameter("流0", "0", "输入流0", GH_ParamAccess.list)
            pManager.AddGenericParameter("流1", "1", "输入流1", GH_ParamAccess.list)
            'no change nickname
            pManager(1).MutableNickName = False
            ' Fixed nicknames keep each stream's label equal to the number the pattern uses for
            ' it.
            pManager(2).MutableNickName = False

            ' The default pattern {0,1} alternates the two initial streams.
            CType(Params.Input(0), Grasshopper.Kernel.Parameters.Param_Integer).SetPersistentData(New Object() {0, 1})
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddGenericParameter("编织", "W", "编织结果", GH_ParamAccess.list)
        End Sub

        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return MyBase.Description + "该模式被指定为索引值 (整数) 的列表, 用于定义收集输入数据的顺序。例如, 假设三条输入流:<BR><BR>" + System.Environment.NewLine + _
                    "<code>" + System.Environment.NewLine + _
                    "(0) = {A;B;C;D;E;F} <BR>" + System.Environment.NewLine + _
                    "(1) = {a;b;c;d;e;f} <BR>" + System.Environment.NewLine + _
                    "(2) = {X;Y;Z} </code><BR><BR>" + System.Environment.NewLine + _
                    "当我们使用模式{0,1,0,1,2}编织这三条流时,我们将得到以下输出流:<BR><BR>" + System.Environment.NewLine + _
                    "<code> {A;a;B;b;X;C;c;D;d;Y;E;e;F;f;Z} </code> <BR><BR> " + System.Environment.NewLine + _
                    "索引{0}和{1}在模式中出现的频率是{2}的两倍,而前两个流的长度也是第三个的两倍。这意味着模式可以重复多次,而不存在任何间隙。<BR><BR>" + System.Environment.NewLine + _
                    "当模式和流不完全匹配时,此电池可以将空值(null)插入输出流,也可以忽略已用尽的流。例如:<BR><BR>" + System.Environment.NewLine + _
                    "<code>" + System.Environment.NewLine + _
                    "(0) = {A;B;C} <BR>" + System.Environment.NewLine + _
                    "(1) = {a;b;c;d;e;f} <BR>" + System.Environment.NewLine + _
                    "(2) = {X;Y;Z} </code><BR><BR>" + System.Environment.NewLine + _
                    "当我们使用与上一次相同的模式来编织这三条流时,若启用了[插入空值],我们将得到以下输出:<BR><BR>" + System.Environment.NewLine + _
                    "<code> {A;a;B;b;X;C;c;null;d;Y;null;e;null;f;Z} </code> <BR><BR> " + System.Environment.NewLine + _
                    "当[插入空值]被禁用时:<BR><BR>" + System.Environment.NewLine + _
                    "<code> {A;a;B;b;X;C;c;d;Y;e;f;Z} </code> <BR><BR>" + System.Environment.NewLine + _
                    "你可以通过菜单中的[输入管理器]添加任意数值的输入流。(此条已过时)"
            End Get
        End Property

        Public Property NullGaps() As Boolean
            Get
                Return m_nullGaps
            End Get
            Set(ByVal value As Boolean)
                m_nullGaps = value
            End Set
        End Property


        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            ' The message changes only on the first iteration, so once per solution.
            If (DA.Iteration = 0) Then
                If (NullGaps) Then
                    Me.Message = "插入空值"
                Else
                    Me.Message = Nothing
                End If
            End If

            ' The pattern is read as plain integers, so unlike the GH_Integer list in
            ' Component_Weave there are no null entries to replace.
            Dim mode As New List(Of Integer)
            If Not DA.GetDataList(0, mode) Then Return
            ' An empty pattern produces no output at all.
            If (mode.Count = 0) Then Return

            Dim src As New List(Of List(Of IGH_Goo))
            Dim src_index As New List(Of Integer)
            ' src(k) is the list from input k+1; a failed read still adds an empty list, so the
            ' indices stay aligned.
            For i As Integer = 1 To Params.Input.Count - 1
                Dim input_list As New List(Of IGH_Goo)
                DA.GetDataList(i, input_list)
                src.Add(input_list)
                ' Cursors start at -1 and are incremented before each read, so the first read is
                ' at 0.
                src_index.Add(-1)
            Next

            Dim result As New List(Of IGH_Goo)
            ' One iteration per pattern pass. Example: pattern {0,1,0,1,2} with streams {A,B,C},
            ' {a,b,c,d,e,f} and {X,Y,Z}. Pass 1 gives A,a,B,b,X; pass 2 gives C,c,gap,d,Y; pass 3
            ' gives gap,e,gap,f,Z. Pass 4 takes nothing and stops the loop.
            While (True)
                Dim result_list As New List(Of IGH_Goo)
                Dim all_null As Boolean = True

                For i As Integer = 0 To mode.Count - 1
                    Dim pattern As Integer = mode(i)
                    ' An out-of-range index reports an error on every pass and never counts as an
                    ' item, so it cannot prevent the loop from ending.
                    If (pattern < 0) OrElse (pattern >= src.Count) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("编织索引{0}超出边界{{0 <= i < {1}}}", pattern, src.Count))
                        If (NullGaps) Then result_list.Add(Nothing)
                        Continue For
                    End If

                    ' Once a stream is exhausted, its cursor keeps growing past the end, so that
                    ' stream stays exhausted for all later passes.
                    src_index(pattern) += 1
                    Dim input As Integer = src_index(pattern)
                    If input >= src(pattern).Count Then
                        If (NullGaps) Then result_list.Add(Nothing)
                        Continue For
                    End If

                    result_list.Add(src(pattern)(input))
                    all_null = False
                Next

                ' The empty last pass is dropped together with any nulls it holds, so the output
                ' never ends in gaps from that pass.
                If (all_null) Then Exit While
                result.AddRange(result_list)
            End While

            DA.SetDataList(0, result)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Weave_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{160C1DF2-E2E8-48e5-B538-F2D6981007E3}")
            End Get
        End Property

        Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
            MyBase.AppendAdditionalComponentMenuItems(menu)
            ' The check state reflects NullGaps, so the menu shows the current mode.
            Menu_AppendItem(menu, "插入空值(&I)", AddressOf Menu_NullGapsClicked, True, NullGaps)
        End Sub

        Private Sub Menu_NullGapsClicked(ByVal sender As Object, ByVal e As EventArgs)
            NullGaps = Not NullGaps
            ' Recomputes so the new mode and its message take effect.
            ExpireSolution(True)
        End Sub


        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetBoolean("NullGaps", NullGaps)
            Return MyBase.Write(writer)
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Defaults to false when the file has no NullGaps entry, instead of keeping whatever
            ' value the instance had.
            NullGaps = False
            If (reader.ItemExists("NullGaps")) Then NullGaps = reader.GetBoolean("NullGaps")
            Return MyBase.Read(reader)
        End Function

#Region "变量参数输出"
        ''' <summary>
        ''' The user may manage inputs through the variable-parameter manager; IsOutputVariable
        ''' keeps the single output fixed.
        ''' </summary>
        Public ReadOnly Property IsInputVariable() As Boolean Implements IGH_VarParamComponent.IsInputVariable
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsOutputVariable() As Boolean Implements IGH_VarParamComponent.IsOutputVariable
            Get
                Return False
            End Get
        End Property

        Public Function IsVariableParam(ByVal e As GH_VarParamEventArgs) As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsVariableParam
            If e.Side = GH_VarParamSide.Output Then Return False

            ' Indices 0 to 2 (the pattern and the first two streams) are fixed, so only inputs
            ' after them count as variable.
            If e.Index <= 2 Then Return False Else Return True
        End Function

        ''' <summary>
        ''' index is the input position, so input i is named stream i-1 because input 0 is the
        ''' pattern. List access is forced because SolveInstance reads each stream as a list.
        ''' </summary>
        Private Sub FixParameterFields(ByVal param As IGH_Param, ByVal index As Integer)
            'Fix all parameter fields for this parameter
            param.NickName = String.Format("{0}", index - 1)
            param.Name = String.Format("流{0}", index - 1)
            param.Description = String.Format("输入流{0}", index - 1)
            param.Access = GH_ParamAccess.list
            param.MutableNickName = False
        End Sub

        ''' <summary>
        ''' Builds a generic input for the position the manager requests and names it after that
        ''' position.
        ''' </summary>
        Public Function ConstructVariable(ByVal e As GH_VarParamEventArgs) As Grasshopper.Kernel.IGH_Param Implements Grasshopper.Kernel.IGH_VarParamComponent.ConstructVariable
            Dim param As New Grasshopper.Kernel.Parameters.Param_GenericObject

            'Fix parameter fields.
            FixParameterFields(param, e.Index)

            Return param
        End Function

        ''' <summary>
        ''' Left empty, because no setup is needed when the manager is created.
        ''' </summary>
        Public Sub ManagerConstructed(ByVal side As GH_VarParamSide, ByVal manager As Grasshopper.GUI.GH_VariableParameterManager) Implements Grasshopper.Kernel.IGH_VarParamComponent.ManagerConstructed
            'this gets called after the manager has been constructed
        End Sub

        ''' <summary>
        ''' Renumbers all stream inputs after an edit, because adding or removing one shifts the
        ''' positions of those after it.
        ''' </summary>
        Public Sub ParametersModified(ByVal side As Grasshopper.Kernel.GH_VarParamSide) Implements Grasshopper.Kernel.IGH_VarParamComponent.ParametersModified
            'This gets called if the parameterset is modified, but not if this is down programmatically.
            If side = GH_VarParamSide.Output Then Return

            For i As Integer = 1 To Params.Input.Count - 1
                FixParameterFields(Params.Input(i), i)
            Next
        End Sub

#End Region

    End Class
End Namespace
