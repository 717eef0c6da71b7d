' Grasshopper component that joins any number of text inputs into one result, placing a separator
' string between fragments. The separator is held in m_join, edited from the context menu, saved
' and loaded by Write and Read, and shown as the component message after each solve. The
' IGH_VariableParameterComponent members let the user add and remove inputs, which are all
' optional string parameters, and VariableParameterMaintenance relabels them by position.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports System.Linq

Namespace StringComponents
    Public Class Component_Concatenate
        Inherits GH_Component
        Implements IGH_InitCodeAware, IGH_VariableParameterComponent

        Public Sub New()
            MyBase.New("连接", "Concat", "连接一些文本碎片", "集合", "文本")
        End Sub


        ''' <summary>
        ''' Init code typed on the canvas goes to the second input; if the first assignment returns
        ''' False, it is retried wrapped in quotes, so a bare word such as abc is assigned as the
        ''' text literal "abc".
        ''' </summary>
        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            If Not AssignInitCodeToInputParameter(1, code) Then
                AssignInitCodeToInputParameter(1, """" + code + """")
            End If
        End Sub


        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.primary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringConcatenation_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{2013E425-8713-42e2-A661-B57E78840337}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("碎片A", "A", "第一个文本碎片", GH_ParamAccess.item)
            pManager.AddTextParameter("碎片B", "B", "第二个文本碎片", GH_ParamAccess.item)
            ' Both inputs are optional so the component still solves when some fragments are
            ' unconnected; the missing ones are just left out.
            pManager.Param(0).Optional = True
            pManager.Param(1).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "R", "由全部碎片连接生成的文本", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim fragments As New List(Of String)
            ' Only inputs that deliver a non-null string are collected, so a missing input adds no
            ' extra separator: A="x", B missing, C="z" with separator "-" gives "x-z".
            For i As Integer = 0 To Params.Input.Count - 1
                Dim input As String = Nothing
                If DA.GetData(i, input) AndAlso input IsNot Nothing Then
                    fragments.Add(input)
                End If
            Next

            ' Guards against m_join being Nothing so that the Join and Length calls below cannot
            ' fail.
            If m_join Is Nothing Then m_join = String.Empty

            DA.SetData(0, String.Join(m_join, fragments.ToArray()))

            ' The message shows the separator in quotes; when it is longer than 8 characters it is
            ' shortened to its first 4 and last 4 characters around an ellipsis, so "abcdefghij"
            ' shows as "abcd…ghij". An empty separator clears the message.
            If m_join.Length = 0 Then
                Message = Nothing
            Else
                Dim txt = m_join
                If m_join.Length > 8 Then txt = m_join.Substring(0, 4) + "…" + m_join.Substring(m_join.Length - 4)
                Message = """" + txt + """"
            End If
        End Sub


        ''' <summary>
        ''' Separator inserted between fragments; when it is empty the fragments are concatenated
        ''' directly. It is persisted under the key JoinSeparator.
        ''' </summary>
        Private m_join As String = String.Empty
        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' An empty separator is not written, and Read then falls back to its empty default
            ' when the key is absent.
            If Not String.IsNullOrEmpty(m_join) Then writer.SetString("JoinSeparator", m_join)
            Return MyBase.Write(writer)
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Reset before reading so a document without the key ends up with an empty separator
            ' rather than a value left from earlier.
            m_join = String.Empty
            reader.TryGetString("JoinSeparator", m_join)
            Return MyBase.Read(reader)
        End Function

        Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
            ' Adds a separator submenu holding a text box prefilled with the current separator;
            ' key presses in that box are handled by Menu_SegmentKeydown.
            GH_DocumentObject.Menu_AppendTextItem(GH_DocumentObject.Menu_AppendItem(menu, "分隔符(&S)").DropDown, _
                m_join, AddressOf Menu_SegmentKeydown, Nothing, True).ToolTipText = "该文本将被插入到碎片之间"
        End Sub
        ''' <summary>
        ''' Runs on each key press in the menu text box. Unchanged text is ignored, so no undo
        ''' record is made and nothing is recomputed; otherwise the undo event is recorded before
        ''' m_join is replaced, and the solution is expired so the output and message refresh.
        ''' </summary>
        Private Sub Menu_SegmentKeydown(ByVal sender As GH_MenuTextBox, ByVal e As System.Windows.Forms.KeyEventArgs)
            If sender.Text = m_join Then Return

            RecordUndoEvent("组合分隔符")
            m_join = sender.Text
            ExpireSolution(True)
        End Sub

        Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
            Return side = GH_ParameterSide.Input
        End Function
        Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
            If side = GH_ParameterSide.Output Then Return False
            ' At least one input must remain, so removal is refused once only one input is left.
            If Params.Input.Count < 2 Then Return False
            Return True
        End Function
        Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
            Dim p As New Grasshopper.Kernel.Parameters.Param_String
            ' A new input gets the first unused capital letter as its nickname, so with A and B
            ' present the next one becomes C, and its name is built from that letter.
            p.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Params.Input)
            p.Name = "碎片" + p.NickName
            p.Optional = True
            Return p
        End Function
        Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
            Return True
        End Function
        ''' <summary>
        ''' Runs after inputs are added or removed. It makes every input optional and assigns
        ''' descriptions by position, with the fourth and all later inputs sharing the
        ''' extra-fragment text.
        ''' </summary>
        Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
            For i As Integer = 0 To Params.Input.Count - 1
                Dim p = Params.Input(i)
                p.Optional = True
                If i = 0 Then
                    p.Description = "第一个文本碎片"
                ElseIf i = 1 Then
                    p.Description = "第二个文本碎片"
                ElseIf i = 2 Then
                    p.Description = "第三个文本碎片"
                Else
                    p.Description = "额外的文本碎片"
                End If
            Next
        End Sub
    End Class
End Namespace
