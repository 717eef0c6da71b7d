' Outputs the edit distance between two texts as computed by GH_StringMatcher.LevenshteinDistance.
' Case can optionally be ignored by upper-casing both texts with invariant rules first. Empty
' texts are answered directly, without calling the matcher.
Imports Grasshopper.Kernel

Namespace StringComponents

''' <summary>
''' Represents a component that can measure the edit distance between two pieces of text.
''' </summary>
Public Class Component_TextDistance
  Inherits GH_Component

  Public Sub New()
    MyBase.New("文本距离",
    "TDist",
                   "计算两段文本之间的编辑距离。",
                   "集合",
                   "文本")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.LehvensteinDistance_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{F7608C4D-836C-4adf-9D1F-3B04E6A2647D}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(
  ByVal pManager As GH_Component.GH_InputParamManager)

    pManager.AddTextParameter(
      "文本A", "A",
      "第一个文本碎片",
      GH_ParamAccess.item)

    pManager.AddTextParameter(
      "文本B", "B",
      "第二个文本碎片",
      GH_ParamAccess.item)

    pManager.AddBooleanParameter(
      "大小写", "C",
      "比较使用区分大小写的匹配",
      GH_ParamAccess.item, True)

  End Sub

  Protected Overrides Sub RegisterOutputParams(
  ByVal pManager As GH_Component.GH_OutputParamManager)

    pManager.AddIntegerParameter(
      "距离", "D",
      "两个碎片之间的编辑距离",
      GH_ParamAccess.item)

  End Sub

  Protected Overrides Sub SolveInstance(
  ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

    Dim text As String = Nothing
    Dim other As String = Nothing
    Dim use_case As Boolean = True

    If Not DA.GetData(0, text) Then Return
    If Not DA.GetData(1, other) Then Return
    ' All three inputs are required; if any is missing, no distance is output.
    If Not DA.GetData(2, use_case) Then Return

    ' When one side is empty, the distance is the other side's length. For example, A "" and B
    ' "abc" give |0 - 3| = 3, and two empty texts give 0.
    If text.Length = 0 Then
      If other.Length = 0 Then
        DA.SetData(0, 0)
      Else
        DA.SetData(0, Math.Abs(text.Length - other.Length))
      End If
      Return
    End If

    If other.Length = 0 Then
      DA.SetData(0, Math.Abs(text.Length - other.Length))
      Return
    End If

    ' Case folding uses invariant upper-casing, so the result does not depend on the machine's
    ' culture. For example, "Abc" and "aBC" both become "ABC".
    If Not use_case Then
      text = text.ToUpperInvariant()
      other = other.ToUpperInvariant()
    End If

    Dim lev As Integer = GH_StringMatcher.LevenshteinDistance(text, other)
    DA.SetData(0, lev)

  End Sub

End Class

End Namespace
