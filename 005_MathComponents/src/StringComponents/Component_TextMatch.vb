' Tests a text against an optional wildcard pattern and an optional regular expression. It outputs
' True only when every non-empty pattern matches, and True when neither pattern is supplied. The
' wildcard test runs first through Visual Basic's Like operator, and a failure returns False
' before the regex is built. Case-insensitive mode upper-cases the text and the wildcard pattern
' with invariant rules and adds IgnoreCase for the regex.
Imports Grasshopper.Kernel
Imports System.Text.RegularExpressions

Namespace StringComponents

''' <summary>
''' Represents a component that can compare a piece of text to various matching algorithms (wildchards and regex)
''' </summary>
Public Class Component_TextMatch
  Inherits GH_Component

  Public Sub New()
    MyBase.New("匹配文本",
    "TMatch",
                   "根据模式匹配文本",
                   "集合",
                   "文本")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MatchString_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{3756C55F-95C3-442c-A027-6B3AB0455A94}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(
  ByVal pManager As GH_Component.GH_InputParamManager)

    pManager.AddTextParameter(
      "文本", "T",
      "要匹配的文本",
      GH_ParamAccess.item)

    pManager.AddTextParameter(
      "模式", "P",
      "(可选)用于进行匹配的通配符模式",
      GH_ParamAccess.item)

    pManager.AddTextParameter(
      "正则", "R",
      "(可选)用于进行匹配的正则表达式(RegEx)模式",
      GH_ParamAccess.item)

    pManager.AddBooleanParameter(
      "大小写", "C",
      "比较使用区分大小写的匹配",
      GH_ParamAccess.item, True)

    pManager(1).Optional = True
    pManager(2).Optional = True

  End Sub

  Protected Overrides Sub RegisterOutputParams(
  ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddBooleanParameter(
      "匹配", "M",
      "True为文本符合全部提供的模式",
      GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(
  ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

    Dim text As String = Nothing
    Dim pattern As String = Nothing
    Dim rgx_pattern As String = Nothing
    Dim matchcase As Boolean = True

    If Not DA.GetData(0, text) Then Return
    ' The text and the case flag are required. The two patterns are optional and are read without
    ' checking whether the read succeeded.
    If Not DA.GetData(3, matchcase) Then Return

    DA.GetData(1, pattern)
    DA.GetData(2, rgx_pattern)

    If text Is Nothing Then Return
    ' Missing patterns become empty strings, which the checks below treat as "no pattern".
    If rgx_pattern Is Nothing Then rgx_pattern = String.Empty
    If pattern Is Nothing Then pattern = String.Empty

    If Not matchcase Then
      text = text.ToUpperInvariant()
      pattern = pattern.ToUpperInvariant()
    End If

    If Not String.IsNullOrEmpty(pattern) Then
      If matchcase Then
        ' Like treats * as any run of characters, ? as one character and # as one digit, so "H*o"
        ' matches "Hello".
        If Not text Like pattern Then
          DA.SetData(0, False)
          Return
        End If
      Else
        If Not text.ToUpperInvariant() Like pattern.ToUpperInvariant() Then
          DA.SetData(0, False)
          Return
        End If
      End If
    End If

    If Not String.IsNullOrEmpty(rgx_pattern) Then

      Dim options As RegexOptions = RegexOptions.CultureInvariant
      ' Text containing Environment.NewLine gets Multiline, so ^ and $ match at each line. Other
      ' text gets Singleline, so . also matches a newline character.
      If text.Contains(Environment.NewLine) Then
        options = options Or RegexOptions.Multiline
      Else
        options = options Or RegexOptions.Singleline
      End If

      If Not matchcase Then
        options = options Or RegexOptions.IgnoreCase
      End If

      ' A match anywhere in the text is enough, because IsMatch searches the text rather than
      ' requiring the whole text to match.
      Dim rgx As New Regex(rgx_pattern, options)
      If Not rgx.IsMatch(text) Then
        DA.SetData(0, False)
        Return
      End If

    End If

    DA.SetData(0, True)

  End Sub

End Class

End Namespace
