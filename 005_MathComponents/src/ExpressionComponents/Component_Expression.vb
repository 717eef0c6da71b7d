Option Strict On
Option Explicit On

Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms
Imports System.Drawing
Imports Grasshopper.GUI.Canvas

Namespace ExpressionComponents
Public Class Component_Expression
    Inherits GH_Component
    Implements IGH_VariableParameterComponent
    Implements IGH_InitCodeAware


    ''' <summary>
    ''' True if the input is valid
    ''' </summary>
    Private m_valid As Boolean = True

    Private m_parser As GH_ExpressionParser

    ''' <summary>
    ''' Names of the variables linked to component inputs
    ''' </summary>
    Private m_variables As New List(Of String)

    Private m_expression As String = "Format(""{0}, {1}"", x, y)"

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        'Add Initial Code if user puts in f(x,y) A = Format()
        If (String.IsNullOrWhiteSpace(code)) Then
            Return
        End If
        ' Only code starting with "f(" is parsed. For "f(a, b) = a + b" the inputs become a and b
        ' and the expression becomes "a + b". Any other code is ignored.
        If (code Like "f(*") Then

            Dim codeParenStart As Integer = code.IndexOf("("c)
            Dim codeParenEnd As Integer = code.IndexOf(")"c, codeParenStart)

            ' IndexOf returns -1 when there is no closing parenthesis, which is below
            ' codeParenStart. In that case everything after "(" is taken as the argument list.
            If (codeParenEnd < codeParenStart) Then
                'Just denote the whole end of code as the arguments.
                codeParenEnd = code.Length
            End If

            ' The search starts after the argument list, so an "=" inside the parentheses is not
            ' mistaken for the assignment.
            Dim equalsIdx As Integer = code.IndexOf("="c, codeParenEnd)

            Dim args = code.Substring(codeParenStart + 1, codeParenEnd - codeParenStart - 1)
            ' Without an "=" after the arguments the expression stays empty, and
            ' BeforeSolveInstance then marks the component invalid.
            Me.Expression = String.Empty

            If (equalsIdx > codeParenEnd) Then
                'Get the expression.
                Me.Expression = code.Substring(equalsIdx + 1).Trim()
            End If


            'Clear the Params and reload initial.
            While Me.Params.Input.Count > 0
                Me.Params.UnregisterInputParameter(Me.Params.Input(0))
            End While

            'Get the active args.
            Dim argArray = args.Split(","c)
            ' Blank entries are skipped, so "f(x,,y)" yields two inputs. Duplicate names are not
            ' filtered here.
            For Each arg In argArray

                'Add a call to regitser param as Variant.
                If (Not String.IsNullOrWhiteSpace(arg)) Then
                    ' The nickname invented by CreateParameter is replaced by the typed argument
                    ' name.
                    Dim param = CreateParameter(GH_ParameterSide.Input, Me.Params.Input.Count)
                    param.NickName = arg.Trim()
                    Me.Params.RegisterInputParam(param)
                End If
            Next

            ' Parameters registered here bypass the usual insert path, so they still need the
            ' optional, item-access and naming setup.
            Me.VariableParameterMaintenance()
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Expression class.
    ''' </summary>
    Public Sub New()
        MyBase.New("表达式", "Expression", "求一个表达式的值", "数学", "脚本")
        ' Input nicknames are the expression's variable names, so renaming an input has to trigger
        ' a recompute.
        AddHandler Params.ParameterNickNameChanged, AddressOf ParamNameChanged
    End Sub

    ''' <summary>
    ''' Creates the custom attributes for this component.
    ''' </summary>
    Public Overrides Sub CreateAttributes()
        m_attributes = New Component_Expression_Attributes(Me)
    End Sub

    ''' <summary>
    ''' Draws the icon in the toolbar panel
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Expression_24x24
        End Get
    End Property

    ''' <summary>
    ''' Returns the exposure level for this component in the UI.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure As Kernel.GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    ''' <summary>
    ''' Returns the ID of this component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{9DF5E896-552D-4c8c-B9CA-4FC147FFA022}")
        End Get
    End Property

#Region "Solve Instance"


    ''' <summary>
    ''' Checks every input for valid variable names. 
    ''' </summary>
    Protected Overrides Sub BeforeSolveInstance()

        ' m_variables is rebuilt in input order. SolveInstance pairs m_variables(i) with input i,
        ' so the two lists must stay the same length and order.
        m_variables = New List(Of String)
        Me.m_parser = Nothing
        m_valid = True


        For i As Integer = 0 To Params.Input.Count - 1
            Dim input As IGH_Param = Params.Input(i)

            Dim name As String = GH_Convert.ToVariableName(input.NickName)
            If Not GH_ExpressionParser.IsValidVariableName(name) Then

                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"参数""{name}""的名称无效。只能使用字母和数值字符且不能以数值开头。")

                m_valid = False
            End If

            ' Invalid names are still added so that indices stay aligned with the inputs.
            m_variables.Add(name)

        Next


        Dim code As String = GH_ExpressionSyntaxWriter.RewriteForEvaluator(Me.Expression)

        ' Failure implies a syntax error in your expression syntax.
        If code Is Nothing Then
            ' m_parser stays Nothing whenever m_valid is False. SolveInstance returns before
            ' touching it in that case.
            m_valid = False

        ' An empty expression cannot be evaluated.
        ElseIf code.Length = 0 Then
            m_valid = False

        End If

        If m_valid Then

            ' Create a new parser instance.
            m_parser = Me.OnPingDocument.CreateExpressionParser()

            ' Cache the code.
            m_parser.CacheSymbols(code)


        End If
    End Sub

    ''' <summary>
    ''' Expression evaluation.
    ''' </summary>

    Protected Overrides Sub SolveInstance(DA As Kernel.IGH_DataAccess)

        ' Only attempt to evaluate if the input is valid.
        If m_valid = False Then
            Return
        End If

        Try

            Dim value As GH_Variant

            For i As Integer = 0 To Params.Input.Count - 1

                ' Get data from the input parameter.
                Dim v As GH_Variant = Nothing
                DA.GetData(i, v)
                ' A missing or unconnected input is passed as an empty variant, so every variable
                ' is always defined for the parser.
                If v Is Nothing Then
                    v = New GH_Variant()
                End If

                ' Foward to parser.
                Me.m_parser.AddVariableEx(m_variables(i), v)

            Next

            ' Evaluate.
            value = m_parser.Evaluate()
            If value.Type = GH_VariantType.unset Then

                DA.SetData(0, Nothing)

                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"表达式无法返回此变量的值:{String.Join(", ", m_variables)}")

            Else
                DA.SetData(0, value.ToGoo())
            End If

        Catch ex As Exception

            ' With no inputs, a failed evaluation outputs the expression text itself instead of
            ' reporting an error.
            If (Params.Input.Count = 0) Then

                'No params, Just return the string with the expression.
                DA.SetData(0, New GH_String(Me.Expression))

            Else

                DA.SetData(0, Nothing)

                ' Something went wrong. 
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"表达式产生一个关于({String.Join(", ", m_variables)})的错误: {ex.Message}")

            End If

        End Try

    End Sub

#End Region

    Public Property Expression() As String
        Get
            Return m_expression
        End Get
        Set(ByVal Value As String)
            ' Ensure we have valid data.
            If (Value Is Nothing) Then
                Value = String.Empty
            End If

            m_expression = Value
        End Set
    End Property

    Public Sub ShowExpressionEditor()

        ' Need to save undo status before this operation.
        Me.TriggerAutoSave()

        ' Create a new expression editor form.
        Dim window As New GH_ExpressionEditor

        ' Set the preview delegate.
        window.PreviewDelegate = New GH_ExpressionEditor.GH_PreviewExpression(AddressOf EditorPreview)

        ' Fill window with variables and their current value.
        Dim param As VariantParameter

        For Each p In Me.Params.Input

            ' Every input is a VariantParameter, because RegisterInputParams and CreateParameter
            ' only ever create that type.
            param = CType(p, VariantParameter)
            Dim data As VariantType = DirectCast(param.VolatileData, GH_Structure(Of VariantType)).FirstItem(True)
            If data Is Nothing Then
                ' Names go through GH_Convert.ToVariableName, the same conversion
                ' BeforeSolveInstance uses, so the editor previews with the same variable names as
                ' the solution.
                window.Variables.Add(GH_Convert.ToVariableName(param.NickName), New GH_Variant)
            Else
                window.Variables.Add(GH_Convert.ToVariableName(param.NickName), data.Value)
            End If

        Next

        ' Set current state.
        window.Expression = Me.Expression

        GH_WindowsFormUtil.CenterFormOnCursor(window, True)
        Dim rc As System.Windows.Forms.DialogResult = window.ShowDialog(Instances.DocumentEditor)

        ' Assign expression once more.
        If rc = Windows.Forms.DialogResult.OK Then

            ' The undo event is recorded before assigning, so undo restores the previous
            ' expression.
            Me.RecordUndoEvent("更改表达式")
            Me.Expression = window.Expression
            If Me.Expression Is Nothing Then Me.Expression = String.Empty
        End If

        ' Quick solution so everything gets redrawn.
        Me.ExpireSolution(True)
    End Sub

    ''' <summary>
    ''' Preview callback for the expression editor.
    ''' </summary>
    Protected Sub EditorPreview(ByVal newExpression As String)
        ' Save undo state before this operation.
        Me.TriggerAutoSave()

        ' Temporarily load Me.Expression with the new expression.
        Dim old As String = Me.Expression
        ' The old expression is put back once ExpireSolution returns, so the preview text only
        ' affects the solution that call runs.
        Me.Expression = newExpression
        If Me.Expression.Length = 0 Then Me.Expression = Nothing

        ' Recompute the solution with the new expression.
        Me.ExpireSolution(True)
        Me.Expression = old
    End Sub

#Region "De/Serialization"

    ''' <summary>
    ''' Write serialization information.
    ''' </summary>
    ''' <param name="writer">Writer object to append information to.</param>
    Public Overloads Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
        ' Simply append the Me.Expression string.
        writer.SetString("Expression", Me.Expression)
        ' The key "Expression" must match the one Read uses.
        Return MyBase.Write(writer)
    End Function

    ''' <summary>
    ''' Read serialization information.
    ''' </summary>
    ''' <param name="reader">Reader object to retrieve information from.</param>
    Public Overloads Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
        Dim value As String
        value = reader.GetString("Expression")


        ' The setter turns a missing value into an empty string, so Expression is never Nothing.
        Me.Expression = value

        Return MyBase.Read(reader)
    End Function

#End Region

#Region "Variables"

    ''' <summary>
    ''' Registers the input for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        Dim xParam As New VariantParameter(), yParam As New VariantParameter()
        ' The default expression uses the names x and y, matching these two inputs.
        pManager.AddParameter(xParam, "X", "x", "表达式变量", GH_ParamAccess.item)
        pManager.AddParameter(yParam, "Y", "y", "表达式变量", GH_ParamAccess.item)

        'Put the parameters we just added in a known state.
        Me.VariableParameterMaintenance()
    End Sub


    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddGenericParameter("结果", "R", "表达式的结果", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Reports that parameters can only be inserted into the input.
    ''' </summary>
    ''' <param name="side">Side for which to ask.</param>
    ''' <param name="index">Parameter index for which to ask.</param>
    ''' <returns>True if the parameter can be inserted, False if not.</returns>
    Public Function CanInsertParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements Grasshopper.Kernel.IGH_VariableParameterComponent.CanInsertParameter
        ' Only inputs are variable; the single result output is fixed.
        If side = GH_ParameterSide.Output Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reports that parameters can be removed from the input.
    ''' </summary>
    ''' <param name="side">Side for which to ask.</param>
    ''' <param name="index">Parameter index for which to ask.</param>
    ''' <returns>True if the parameter can be removed, False if not.</returns>
    Public Function CanRemoveParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements Grasshopper.Kernel.IGH_VariableParameterComponent.CanRemoveParameter
        If side = GH_ParameterSide.Output Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Create a new input parameter at the specified location.
    ''' </summary>
    ''' <param name="side">Side of the component to insert a parameter into.</param>
    ''' <param name="index">Location on the specified side to insert this parameter.</param>
    ''' <returns>A new variant parameter.</returns>
    Public Function CreateParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Kernel.IGH_Param Implements Grasshopper.Kernel.IGH_VariableParameterComponent.CreateParameter

        ' Determine nickname for this parameter.
        Dim name As String = GH_ComponentParamServer.InventUniqueNickname("xyzuvwabcdefghijklmnopqrst", Params.Input)

        ' Create a new variant parameter.
        Dim parameter As New VariantParameter()
        parameter.NickName = name

        ' Return new parameter.
        Return parameter
    End Function

    ''' <summary>
    ''' Allows the removal of any parameter.
    ''' </summary>
    Public Function DestroyParameter(ByVal side As GH_ParameterSide, ByVal index As Integer) As Boolean Implements Grasshopper.Kernel.IGH_VariableParameterComponent.DestroyParameter
        Return True
    End Function

    ''' <summary>
    ''' Puts all input and output parameters in a known/named state.
    ''' </summary>
    Public Sub VariableParameterMaintenance() Implements Grasshopper.Kernel.IGH_VariableParameterComponent.VariableParameterMaintenance
        ' Setup all parameters in a known state.
        For Each param In Me.Params.Input
            ' Inputs are optional so an unconnected variable still lets the component solve; it is
            ' evaluated as an empty variant.
            param.Optional = True
            param.Access = Kernel.GH_ParamAccess.item
            param.Name = String.Format("{0}", Kernel.GH_Convert.ToVariableName(param.NickName))
            param.Description = "表达式变量"
        Next
    End Sub

    ''' <summary>
    ''' Is called during a ParameterNickNameChanged event. When an input
    ''' parameter is renamed, the variable names change, so the solution
    ''' is expired.
    ''' </summary>
    Private Sub ParamNameChanged(ByVal sender As Object, ByVal e As GH_ParamServerEventArgs)
        If e.ParameterSide = GH_ParameterSide.Input Then
            ' Only input nickname changes matter, since only they change the variable names.
            If e.OriginalArguments.Type = GH_ObjectEventType.NickName Then
                Me.ExpireSolution(True)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
