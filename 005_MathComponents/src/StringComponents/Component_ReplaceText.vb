' Replaces every occurrence of a search fragment in a text with a replacement, or removes it when
' no replacement is given. In recursive mode SolveInstance repeats the replace pass until the text
' length stops changing, so that replacements which create new matches are applied again. The
' recursive flag is kept in _RecursiveReplace and toggled from the context menu with an undo
' record. UpdateMessage shows it on the component's Message, and the flag is saved and loaded with
' the document.
Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace StringComponents

''' <summary>
''' Represents a component to execute a replace action across some text.
''' </summary>
Public Class Component_ReplaceText
  Inherits GH_Component

  Public Sub New()
    MyBase.New("替换文本",
    "Rep",
                   "将搜索到的特定文本碎片全部替换为另一个",
                   "集合",
                   "文本")

    ' Starts in non-recursive mode. UpdateMessage must follow, because the property setter does
    ' not touch Message.
    Me.RecursiveReplace = False
    Me.UpdateMessage()

  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.ReplaceString_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{4DF8DF00-3635-45bd-95E6-F9206296C110}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(
  ByVal pManager As GH_Component.GH_InputParamManager)

    pManager.AddTextParameter(
      "文本", "T",
      "要在其上操作的文本",
      GH_ParamAccess.item)

    pManager.AddTextParameter(
      "查找", "F",
      "要被替换的碎片。",
      GH_ParamAccess.item)

    pManager.AddTextParameter(
      "替换", "R",
      "(可选)用来替换的碎片。若无连入，F的全部搜索结果都将被移除。",
      GH_ParamAccess.item)

    pManager(1).Optional = True
    pManager(2).Optional = True

  End Sub

  Protected Overrides Sub RegisterOutputParams(
  ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddTextParameter(
      "结果", "R",
      "文本替换的结果",
      GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(
  ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

    Dim text As String = Nothing
    Dim find As String = Nothing
    Dim replace As String = Nothing

    If Not DA.GetData(0, text) Then Return
    ' A null text gives no output rather than an error.
    If text Is Nothing Then Return

    DA.GetData(1, find)

    ' String.Replace rejects an empty search value, so a missing or empty F passes the text
    ' through unchanged.
    If String.IsNullOrEmpty(find) Then
      DA.SetData(0, text)
      Return
    End If

    DA.GetData(2, replace)
    If replace Is Nothing Then replace = String.Empty

    ' Only the length is compared between passes, so a pass that keeps the length ends the loop
    ' even in recursive mode (for example F "ab" with R "ba"). Recursive example with text "aaaa",
    ' F "aa" and R "a": pass one gives "aa", pass two gives "a", and pass three keeps length 1 and
    ' stops. Non-recursive mode stops at "aa".
    Dim current_len As Integer = text.Length

    Do

      text = text.Replace(find, replace)
      Dim new_len As Integer = text.Length

      If current_len = new_len Then Exit Do
      current_len = new_len

      ' In non-recursive mode, or when the replacement contains the search text (so every pass
      ' would recreate a match), the loop exits after one pass that changed the text.
      If Not Me.RecursiveReplace OrElse replace.Contains(find) Then
        Exit Do
      End If

    Loop

    DA.SetData(0, text)

  End Sub

  Private _RecursiveReplace As Boolean
  ''' <summary>
  ''' Gets or sets the recursive mode of this component.
  ''' </summary>
  Public Property RecursiveReplace As Boolean
    Get
      Return _RecursiveReplace
    End Get
    Set(ByVal value As Boolean)
      _RecursiveReplace = value
    End Set
  End Property

  Private Sub UpdateMessage()

    If (Me.RecursiveReplace) Then
      Me.Message = "递归"
    Else
      Me.Message = Nothing
    End If

  End Sub

  Protected Overrides Sub AppendAdditionalComponentMenuItems(
    ByVal menu As System.Windows.Forms.ToolStripDropDown)

    Dim item = Menu_AppendItem(menu, "递归",
                               AddressOf Menu_RecursiveClicked, True, Me.RecursiveReplace)
    item.ToolTipText = "执行替换,直到文本不再更改"

  End Sub

  Private Sub Menu_RecursiveClicked(
                  sender As Object,
                  e As EventArgs)

    ' The undo record is taken before the flag flips, so undoing restores the previous mode.
    ' ExpireSolution(True) then recomputes using the new mode.
    Me.RecordUndoEvent("递归替换")
    Me.RecursiveReplace = Not Me.RecursiveReplace
    Me.UpdateMessage()
    ExpireSolution(True)

  End Sub

  Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
    writer.SetBoolean("RecursiveReplace", Me.RecursiveReplace)
    Return MyBase.Write(writer)
  End Function

  Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
    ' Files without this key keep the False set by the constructor.
    If reader.ItemExists("RecursiveReplace") Then
      Me.RecursiveReplace = reader.GetBoolean("RecursiveReplace")
    End If
    Me.UpdateMessage()
    Return MyBase.Read(reader)
  End Function

End Class

End Namespace
