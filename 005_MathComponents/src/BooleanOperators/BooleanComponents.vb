' Defines four Grasshopper components for Boolean logic: NAND, NOR and XNOR on two inputs, and a
' majority vote on three. Each class registers Boolean item inputs and one Boolean output. Its
' SolveInstance reads every input in index order and writes one result only when all reads
' succeed. The NAND, NOR and XNOR classes also build an HTML truth table for their help text. All
' four return the same exposure flags, so they are listed together in one ribbon section.
Imports System
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry
Imports GH = Grasshopper
Imports MathComponents.My.Resources


Namespace BooleanOperators

  ''' <summary>
  ''' Two-input NAND component: the result is False only when both inputs are True.
  ''' </summary>
  Public Class Component_NandGate
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      ' The base constructor takes, in order, the display name, nickname, description, category
      ' tab and subcategory panel; the last two place the component on the ribbon.
      MyBase.New("与非门", "Nand", "执行布尔值析舍(NAND门)。", "数学", "运算符")
    End Sub

    Protected Overloads Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      ' Registration order fixes the parameter indices, so A is index 0 and B is index 1 in
      ' SolveInstance; reordering these lines would swap the values GetData reads.
      pManager.AddBooleanParameter("A", "A", "左手布尔值", GH_ParamAccess.item)
      pManager.AddBooleanParameter("B", "B", "右手布尔值", GH_ParamAccess.item)
    End Sub

    Protected Overloads Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("结果", "R", "产生的值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Boolean = Nothing
      Dim b As GH_Boolean = Nothing

      ' AndAlso short-circuits: if A cannot be read, B is never fetched and no output is set for
      ' this iteration, so the output stays empty rather than receiving a default.
      If DA.GetData(0, a) AndAlso DA.GetData(1, b) Then
        ' For example, A=True and B=False gives True And False = False, and Not False = True. Only
        ' the case where both inputs are True yields False.
        DA.SetData(0, Not (a.Value And b.Value))
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Combines the sixth ribbon section with the obscure flag; the other gate classes here
        ' return the same value so they group together.
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return NANDGate_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        ' The component is identified by this fixed GUID, so changing it would stop previously
        ' saved definitions from finding this component.
        Return New Guid("{5CA5DE6B-BC71-46c4-A8F7-7F30D7040ACB}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        ' Five rows by three columns: row 0 is the header row (left, right, result), and rows 1 to
        ' 4 cover every combination of the two inputs.
        Dim table As New GH.GUI.HTML.GH_HtmlTable(5, 3, True)
        table.Content(0, 0) = "左"
        table.Content(0, 1) = "右"
        table.Content(0, 2) = "结果"
        table.Content(1, 0) = "True"
        table.Content(1, 1) = "True"
        table.Content(1, 2) = "False"
        table.Content(2, 0) = "True"
        table.Content(2, 1) = "False"
        table.Content(2, 2) = "True"
        table.Content(3, 0) = "False"
        table.Content(3, 1) = "True"
        table.Content(3, 2) = "True"
        table.Content(4, 0) = "False"
        table.Content(4, 1) = "False"
        table.Content(4, 2) = "True"

        ' The help text is the constructor's description, a short note, a line break, and then the
        ' HTML rendering of the truth table.
        Return Description & "这是一个反相的与门。" & "<BR><BR> " & vbCrLf & table.FormatHtml()
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Two-input NOR component: the result is True only when both inputs are False.
  ''' </summary>
  Public Class Component_NorGate
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("或非门", "Nor", "执行布尔值合舍(NOR门)。", "数学", "运算符")
    End Sub

    Protected Overloads Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBooleanParameter("A", "A", "左手布尔值", GH_ParamAccess.item)
      pManager.AddBooleanParameter("B", "B", "右手布尔值", GH_ParamAccess.item)
    End Sub

    Protected Overloads Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("结果", "R", "产生的值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Boolean = Nothing
      Dim b As GH_Boolean = Nothing

      ' Uses the same all-or-nothing input read as the NAND component, so a missing A or B leaves
      ' the output empty.
      If DA.GetData(0, a) AndAlso DA.GetData(1, b) Then
        ' For example, A=False and B=False gives False Or False = False, and Not False = True. Any
        ' True input makes the result False.
        DA.SetData(0, Not (a.Value Or b.Value))
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return NORGate_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{548177C2-D1DB-4172-B667-BEC979E2D38B}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Dim table As New GH.GUI.HTML.GH_HtmlTable(5, 3, True)
        table.Content(0, 0) = "左"
        table.Content(0, 1) = "右"
        table.Content(0, 2) = "结果"
        table.Content(1, 0) = "True"
        table.Content(1, 1) = "True"
        table.Content(1, 2) = "False"
        table.Content(2, 0) = "True"
        table.Content(2, 1) = "False"
        table.Content(2, 2) = "False"
        table.Content(3, 0) = "False"
        table.Content(3, 1) = "True"
        table.Content(3, 2) = "False"
        table.Content(4, 0) = "False"
        table.Content(4, 1) = "False"
        table.Content(4, 2) = "True"

        Return Description & "这是一个反相的或门。<BR><BR>" & vbCrLf & table.FormatHtml()
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Two-input XNOR component: the result is True when both inputs have the same value.
  ''' </summary>
  Public Class Component_XnorGate
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("同或门", "Xnor", "执行布尔值等价(XNOR门)。", "数学", "运算符")
    End Sub

    Protected Overloads Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBooleanParameter("A", "A", "左手布尔值", GH_ParamAccess.item)
      pManager.AddBooleanParameter("B", "B", "右手布尔值", GH_ParamAccess.item)
    End Sub

    Protected Overloads Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("结果", "R", "产生的值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Boolean = Nothing
      Dim b As GH_Boolean = Nothing

      If DA.GetData(0, a) AndAlso DA.GetData(1, b) Then
        ' The equality of the two Boolean values is already the XNOR result. For example, True =
        ' True gives True, and True = False gives False.
        DA.SetData(0, Convert.ToBoolean(a.Value = b.Value))
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return XNORGate_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{B6AEDCAC-BF43-42d4-899E-D763612F834D}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Dim table As New GH.GUI.HTML.GH_HtmlTable(5, 3, True)
        table.Content(0, 0) = "左"
        table.Content(0, 1) = "右"
        table.Content(0, 2) = "结果"
        table.Content(1, 0) = "True"
        table.Content(1, 1) = "True"
        table.Content(1, 2) = "True"
        table.Content(2, 0) = "True"
        table.Content(2, 1) = "False"
        table.Content(2, 2) = "False"
        table.Content(3, 0) = "False"
        table.Content(3, 1) = "True"
        table.Content(3, 2) = "False"
        table.Content(4, 0) = "False"
        table.Content(4, 1) = "False"
        table.Content(4, 2) = "True"

        Return Description & "只有两个输入相同才能使结果为True。" & "同或门是一个反相异或门。<BR><BR>" & vbCrLf & table.FormatHtml()
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Three-input majority component: the result is True when at least two of the three inputs are
  ''' True.
  ''' </summary>
  Public Class Component_BooleanMajorityVote
    Inherits GH.Kernel.GH_Component

    Public Sub New()
      MyBase.New("多数门", "Vote", "计算三个布尔值中的多数票。", "数学", "运算符")
    End Sub

    Protected Overloads Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBooleanParameter("A", "A", "第一个布尔值", GH_ParamAccess.item)
      pManager.AddBooleanParameter("B", "B", "第二个布尔值", GH_ParamAccess.item)
      ' The third input takes index 2, which the extra GetData call in SolveInstance depends on.
      pManager.AddBooleanParameter("C", "C", "第三个布尔值", GH_ParamAccess.item)
    End Sub

    Protected Overloads Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("结果", "R", "平均值", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim a As GH_Boolean = Nothing
      Dim b As GH_Boolean = Nothing
      Dim c As GH_Boolean = Nothing

      ' All three reads must succeed; the chain stops at the first failure and nothing is written.
      If DA.GetData(0, a) AndAlso DA.GetData(1, b) AndAlso DA.GetData(2, c) Then
        ' At least two inputs are True exactly when some pair is True. For example, A=True,
        ' B=False, C=True makes the pair A And C True, so the result is True. A=True, B=False,
        ' C=False makes every pair False, so the result is False.
        If (a.Value And b.Value) Or (a.Value And c.Value) Or (b.Value And c.Value) Then
          DA.SetData(0, True)
        Else
          DA.SetData(0, False)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return TernaryMajorityVote_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{78669F9C-4FEA-44fd-AB12-2A69EEEC58DE}")
      End Get
    End Property

  End Class

End Namespace
