' Interleaves several input lists into one output list, following a repeating pattern of stream
' indices, and lets the user add or remove stream inputs. The pattern is applied pass after pass:
' each occurrence of an index takes the next unused item of that stream, and the process stops at
' the first pass that yields no item. A flag decides whether exhausted or invalid pattern entries
' leave null placeholders or are skipped. The user toggles this flag from the context menu, and it
' is saved with the document. The variable-parameter methods keep input 0 as the pattern and
' rename every later input to its stream number, so the nicknames match the indices used in the
' pattern.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ArrayComponents
    Public Class Component_Weave
        Inherits GH_Component
        Implements IGH_VariableParameterComponent

        ''' <summary>
        ''' Backing field for NullGaps; false means gaps are dropped rather than filled with nulls.
        ''' </summary>
        Protected m_null_gaps As Boolean = False

        Public Sub New()
            MyBase.New("编织", "编织", "使用自定义模式编织一组输入数据。", "集合", "列表")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddIntegerParameter("模式", "P", "输入索引的编织模式", GH_ParamAccess.list)
            pManager.AddGenericParameter(String.Empty, String.Empty, String.Empty, GH_ParamAccess.list)
            pManager.AddGenericParameter(String.Empty, String.Empty, String.Empty, GH_ParamAccess.list)
            ' Runs after the two default streams exist, because they are registered with empty
            ' strings and get their names, nicknames and list access from this call.
            VariableParameterMaintenance()
            ' The default pattern {0,1} alternates the two initial streams one item at a time.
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
                Return m_null_gaps
            End Get
            Set(ByVal value As Boolean)
                m_null_gaps = value
            End Set
        End Property

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            ' The message is set only on the first iteration, so it changes once per solution
            ' rather than once per data-tree branch.
            If (DA.Iteration = 0) Then
                If (NullGaps) Then
                    Me.Message = "插入空值"
                Else
                    Me.Message = Nothing
                End If
            End If
            Dim mode As New List(Of GH_Integer)
            If Not DA.GetDataList(0, mode) Then Return
            ' An empty pattern would make every pass empty, so the method returns without output.
            If (mode.Count = 0) Then Return

            Dim src As New List(Of List(Of IGH_Goo))
            Dim src_index As New List(Of Integer)
            ' Streams are inputs 1 onward, so src(k) holds input k+1 and pattern index k refers to
            ' it. A failed or empty read still adds an empty list, which keeps this alignment.
            For i As Integer = 1 To Params.Input.Count - 1
                Dim input_list As New List(Of IGH_Goo)
                DA.GetDataList(i, input_list)
                src.Add(input_list)
                ' Each cursor starts at -1 because it is incremented before use, so the first read
                ' is at 0.
                src_index.Add(-1)
            Next

            Dim result As New List(Of IGH_Goo)
            ' Each loop iteration is one full pass of the pattern. Example: pattern {0,1}, stream
            ' 0 = {A,B,C}, stream 1 = {a}. The passes give {A,a}, {B,gap} and {C,gap}, and then a
            ' pass with no items ends the loop. The output is {A,a,B,null,C,null} with NullGaps
            ' and {A,a,B,C} without.
            While (True)
                Dim result_list As New List(Of IGH_Goo)
                ' Stays true until at least one real item is taken in this pass; nulls added for
                ' gaps do not clear it.
                Dim all_null As Boolean = True

                For i As Integer = 0 To mode.Count - 1
                    ' A null pattern entry is replaced in the list itself, so it counts as stream
                    ' 0 in this pass and in every later pass.
                    If mode(i) Is Nothing Then mode(i) = New GH_Integer(0)
                    Dim pattern As Integer = mode(i).Value

                    ' An out-of-range index adds an error message on every pass and never supplies
                    ' items, so it cannot keep the loop running.
                    If (pattern < 0) OrElse (pattern >= src.Count) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("编织索引{0}超出边界{{0 <= i < {1}}}", pattern, src.Count))
                        If (NullGaps) Then result_list.Add(Nothing)
                        Continue For
                    End If

                    ' The cursor advances even when the stream is already exhausted, so it only
                    ' grows and later reads of that stream keep failing.
                    src_index(pattern) += 1
                    Dim input As Integer = src_index(pattern)
                    If input >= src(pattern).Count Then
                        If (NullGaps) Then result_list.Add(Nothing)
                        Continue For
                    End If

                    result_list.Add(src(pattern)(input))
                    all_null = False
                Next

                ' The last pass is discarded whole, so any trailing nulls it holds never reach the
                ' output. If no pattern entry ever reads an item, the output is an empty list.
                If (all_null) Then Exit While
                result.AddRange(result_list)
            End While

            DA.SetDataList(0, result)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Weave_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{50FACCBD-9C92-4175-A5FA-D65E36013DB6}")
            End Get
        End Property

        Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
            MyBase.AppendAdditionalComponentMenuItems(menu)
            ' The check state mirrors NullGaps, so the menu item shows the current mode.
            Menu_AppendItem(menu, "插入空值(&I)", AddressOf Menu_NullGapsClicked, True, NullGaps)
        End Sub

        Private Sub Menu_NullGapsClicked(ByVal sender As Object, ByVal e As EventArgs)
            NullGaps = Not NullGaps
            ' Recomputes with the new flag; the message is refreshed on the first iteration of
            ' that solution.
            ExpireSolution(True)
        End Sub


        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetBoolean("NullGaps", NullGaps)
            Return MyBase.Write(writer)
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Reset first, so a file without the NullGaps entry loads with gaps off instead of
            ' keeping the current value.
            NullGaps = False
            If (reader.ItemExists("NullGaps")) Then NullGaps = reader.GetBoolean("NullGaps")
            Return MyBase.Read(reader)
        End Function


        Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
            ' Only inputs can be added, and index 0 is refused so nothing is ever inserted ahead
            ' of the pattern input.
            If (side = GH_ParameterSide.Output) Then Return False
            If (index = 0) Then Return False
            Return True
        End Function
        Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
            If (side = GH_ParameterSide.Output) Then Return False
            ' With three inputs, only the pattern and two streams remain, so removal is blocked to
            ' keep at least two streams.
            If (Params.Input.Count <= 3) Then Return False
            If (index = 0) Then Return False
            Return True
        End Function
        Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            ' New inputs are generic, so a stream can carry any data type.
            Return New Grasshopper.Kernel.Parameters.Param_GenericObject()
        End Function
        Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            Return True
        End Function
        ''' <summary>
        ''' Renumbers every stream input by its position: input i becomes stream i-1, with list
        ''' access and a fixed nickname. Removing a middle input therefore shifts the names of all
        ''' inputs after it.
        ''' </summary>
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For i As Integer = 1 To Params.Input.Count - 1
                Dim param As IGH_Param = Params.Input(i)
                param.Name = String.Format("流{0}", i - 1)
                param.NickName = String.Format("{0}", i - 1)
                param.Description = String.Format("输入流{0}", i - 1)
                param.Access = GH_ParamAccess.list
                param.MutableNickName = False
            Next
        End Sub
    End Class
End Namespace
