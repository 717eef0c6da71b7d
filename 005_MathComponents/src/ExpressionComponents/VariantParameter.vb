' Declares the Grasshopper parameter that carries VariantType items, which wrap expression
' variables. The parameter is hidden from the toolbar, reports the type name Variant, and builds
' its help page with GH_HtmlFormatter. Incoming data is converted by VariantType.CastFrom, not
' here.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions

Namespace ExpressionComponents
  Public Class VariantParameter
    Inherits GH_Param(Of VariantType)

    Public Sub New()
      MyBase.New(New GH_InstanceDescription("表达式变量", "Var", "一个表达式变量", "参数", "实用"))
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{BA80FD98-91A1-4958-B6A7-A94E40E52BDB}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.VariantParameter_24x24
      End Get
    End Property

    ''' <summary>
    ''' This name matches VariantType.TypeName, so the parameter and the data it holds are both
    ''' reported as Variant.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Variant"
      End Get
    End Property
    ''' <summary>
    ''' The help text is built on request. The title, description, contact entry and one remark are
    ''' set on the formatter, and HtmlFormat renders them into the string that is returned.
    ''' </summary>
    Protected Overrides Function HtmlHelp_Source() As String
      Dim hf As New GUI.HTML.GH_HtmlFormatter(Me)
      With hf
        .Title = "表达式变量(Variant)参数"
        .Description = "表示一列表达式变量。显式关系的表达式可以处理几种不同的数据类型，例如数值，布尔值，文本和点(等)。表达式变量参数收集并尝试将全部数据转换为这些类型，以便它们可以用作表达式变量。"
        .ContactURI = "https://discourse.teltera.com/"
        .AddRemark("若此参数遇到无法将其转换的数据，则会向变量列表中添加一个空值条目。")
      End With
      Return hf.HtmlFormat
    End Function

  End Class
End Namespace
