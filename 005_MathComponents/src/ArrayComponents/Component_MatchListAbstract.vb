Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Namespace ArrayComponents
  ''' <summary>
  ''' Base of the list matching components: any number of list inputs, each with an output of the
  ''' same letter that receives the matched list. Subclasses do the matching and own the menu modes.
  ''' </summary>
  Public MustInherit Class Component_MatchListAbstract
    Inherits GH_Component
    Implements IGH_VariableParameterComponent

    ''' <summary>
    ''' Hands the five descriptive strings straight to GH_Component; each subclass supplies its own
    ''' name, nickname, description, category and subcategory.
    ''' </summary>
    Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
      MyBase.New(name, nickname, description, category, subCategory)
    End Sub

    ''' <summary>
    ''' Only the starting pair A and B is created here; further inputs come through the
    ''' variable-parameter interface below, up to the cap set in CanInsertParameter.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGenericParameter("列表A", "A", "要匹配的列表A", GH_ParamAccess.list)
      pManager.AddGenericParameter("列表B", "B", "要匹配的列表B", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' Registers one output per starting input, then runs VariableParameterMaintenance so the first
    ''' layout gets the same names, access and optional flags as every later add or remove.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGenericParameter("列表A", "A", "已匹配的列表A", GH_ParamAccess.list)
      pManager.AddGenericParameter("列表B", "B", "已匹配的列表B", GH_ParamAccess.list)
      VariableParameterMaintenance()
    End Sub

    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
      ' Only inputs may be added; outputs follow through VariableParameterMaintenance. The cap of
      ' 26 keeps letters inside A to Z: index 25 maps to Z, and a 27th input would get the
      ' character after Z.
      Return side = GH_ParameterSide.Input AndAlso Params.Input.Count < 26
    End Function

    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
      ' Keeps at least one input, so at least one input/output pair always exists.
      Return side = GH_ParameterSide.Input AndAlso Params.Input.Count > 1
    End Function

    ''' <summary>
    ''' New inputs start as generic objects with no naming; VariableParameterMaintenance gives them
    ''' their letter afterwards.
    ''' </summary>
    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
      Return New Param_GenericObject()
    End Function

    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
      ' Nothing to release, so removal is always accepted.
      Return True
    End Function

    ''' <summary>
    ''' Keeps one output per input and names each pair by its position: A, B, C...
    ''' </summary>
    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
      ' Adds outputs until the counts match, then trims from the end. For example, removing B from
      ' inputs A, B, C drops the last output, and the loop below renames the remaining pairs A and
      ' B by position.
      While Params.Output.Count < Params.Input.Count
        Params.RegisterOutputParam(New Param_GenericObject())
      End While
      While Params.Output.Count > Params.Input.Count
        Params.UnregisterOutputParameter(Params.Output(Params.Output.Count - 1))
      End While
      For i As Integer = 0 To Params.Input.Count - 1
        ' The letter comes from position, not from the old nickname: i = 2 gives 65 + 2 = 67,
        ' which is "C".
        Dim letter As String = ChrW(AscW("A"c) + i)
        Dim input As IGH_Param = Params.Input(i)
        Dim output As IGH_Param = Params.Output(i)
        input.Name = "列表" & letter : input.NickName = letter : input.Description = "要匹配的列表" & letter
        output.Name = "列表" & letter : output.NickName = letter : output.Description = "已匹配的列表" & letter
        ' List access is set again on every pass, so a parameter created by CreateParameter ends
        ' up with the same access as the registered ones.
        input.Access = GH_ParamAccess.list : output.Access = GH_ParamAccess.list
        ' Every input is optional, so the component can still solve when some inputs have no data.
        input.Optional = True
      Next
    End Sub
  End Class
End Namespace
