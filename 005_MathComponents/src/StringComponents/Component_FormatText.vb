Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports System.Collections.Generic

Namespace StringComponents

''' <summary>
''' Represents a component that can format data using a string formatting mechanism.
''' </summary>
Public Class Component_FormatText
  Inherits GH_Component
  Implements IGH_VariableParameterComponent

  ''' <summary>
  ''' Inputs 0 and 1 are always the format and the culture. Every input from index 2 on fills one
  ''' placeholder, so input x fills {x-2}.
  ''' </summary>
  Public Sub New()
    MyBase.New("格式",
    "格式",
                   "使用占位符和格式化标记来格式化一些数据",
                   "集合",
                   "文本")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.FormatString_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{758D91A0-4AEC-47F8-9671-16739A8A2C5D}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(
  ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddTextParameter(
      "格式", "F",
      "文本格式",
      GH_ParamAccess.item)

    pManager.AddCultureParameter(
      "文化", "C",
      "格式化文化",
      GH_ParamAccess.item,
      Globalization.CultureInfo.InvariantCulture)

    ''Add two by default, if the user wants more, theyll just have to work for it
    pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)
    pManager.AddGenericParameter("", "", "", GH_ParamAccess.item)

    Me.VariableParameterMaintenance()
  End Sub

  Protected Overrides Sub RegisterOutputParams(
  ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddTextParameter(
      "文本", "T",
      "已格式化的文本",
      GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(
  ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

    Dim format As String = Nothing
    Dim culture As Global.System.Globalization.CultureInfo = Nothing

    ' If the format or the culture is missing, the output stays unset.
    If Not DA.GetData(0, format) Then Return
    If Not DA.GetData(1, culture) Then Return

    Dim args As New List(Of Object)
    Dim filled As Integer = 0

    ' Data inputs start at index 2 because the two fixed inputs come first.
    For x As Integer = 2 To Params.Input.Count - 1
      Dim raw_x As Goo.IGH_Goo = Nothing

      If DA.GetData(x, raw_x) Then

        If raw_x Is Nothing Then
          args.Add(Nothing)
        Else

          ' The goo wrapper is unwrapped so that String.Format sees the underlying value and
          ' applies its own format specifiers and culture to it.
          Dim data = raw_x.ScriptVariable()

          If Not data Is Nothing Then
            args.Add(data)
          Else
            args.Add(data)
            'Note: Q: what harm can be done here?
            'A.: The null case is actually more likely to be
            'valid for most purposes. Its funcs finding
            'typeconv errors that we care about more,
            'unfortunately theyre dumb... Just trying to make
            'this so theyll work :P
          End If

        End If
        filled = args.Count

      Else
        args.Add(Nothing)
      End If

    Next
    ' Empty inputs after the last one with data give no argument, so their placeholders still throw.
    args.RemoveRange(filled, args.Count - filled)

    Try
      ' String.Format throws on a malformed format or on a placeholder with no matching argument.
      ' For example, "{2}" with only two data inputs throws. The error is shown on the component
      ' and no text is output.
      Dim data = String.Format(culture, format, args.ToArray())
      DA.SetData(0, data)
    Catch ex As Exception
      Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
    End Try

  End Sub

  Public Function CanInsertParameter(
                                side As GH_ParameterSide,
                                index As Integer) As Boolean _
                                    Implements IGH_VariableParameterComponent.CanInsertParameter

    ' Nothing may be inserted at index 0 or 1, so the format and culture stay in front. Data
    ' inputs can only be added from index 2 on.
    If (side = GH_ParameterSide.Output) Then
      Return False
    ElseIf (index = 0) Then
      Return False
    ElseIf (index = 1) Then
      Return False
    Else
      Return True
    End If

  End Function

  Public Function CanRemoveParameter(
                                    side As GH_ParameterSide,
                                    index As Integer) As Boolean _
                                        Implements IGH_VariableParameterComponent.CanRemoveParameter

    ' The format and culture inputs can never be removed. Only data inputs can be removed.
    If (side = GH_ParameterSide.Output) Then
      Return False
    ElseIf (index = 0) Then
      Return False
    ElseIf (index = 1) Then
      Return False
    Else
      Return True
    End If

  End Function

  Public Function CreateParameter(
                              side As GH_ParameterSide,
                              index As Integer) As IGH_Param _
                                  Implements IGH_VariableParameterComponent.CreateParameter

    ' Added inputs are generic, so any data type can be formatted.
    Return New Param_GenericObject()

  End Function

  Public Function DestroyParameter(
                              side As GH_ParameterSide,
                              index As Integer) As Boolean _
                                  Implements IGH_VariableParameterComponent.DestroyParameter

    Return True

  End Function

  Public Sub VariableParameterMaintenance() _
      Implements IGH_VariableParameterComponent.VariableParameterMaintenance

    'Corrects the nicknames and names of the data inputs
    'to help indicate the order in which they are applied.

    For x As Integer = 2 To Params.Input.Count - 1

      ' This runs after every insert or remove, so numbering stays contiguous. Input 4 becomes "2"
      ' and fills {2}. The nickname is locked so that it cannot drift from that placeholder.
      With Params.Input(x)
        .NickName = String.Format("{0}", x - 2)
        .Name = String.Format("数据{0}", x - 2)
        ' Doubled braces are literal in String.Format, so for x = 3 the description shows "{1}".
        .Description = String.Format(
                        "要插入到{{{0}}}标签处的数据",
                        x - 2)
        .Optional = True
        .MutableNickName = False
      End With

    Next

  End Sub

End Class

End Namespace
