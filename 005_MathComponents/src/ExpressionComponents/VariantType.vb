' Wraps a GH_Variant, the value type that Grasshopper expressions use, as goo so that it can
' travel through VariantParameter. Construction and duplication store a duplicate of the variant,
' and a Value of Nothing marks the instance invalid. Values are converted in through
' GH_Convert.ToVariant and converted out through a check of whether the requested type can hold a
' GH_Variant.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions

Namespace ExpressionComponents
  Public Class VariantType
    Inherits GH_Goo(Of GH_Variant)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores var.Duplicate rather than var itself. A Nothing argument leaves Value empty, which
    ''' makes IsValid false.
    ''' </summary>
    Public Sub New(var As GH_Variant)
      If var Is Nothing Then
        Value = Nothing
      Else
        Value = var.Duplicate
      End If
    End Sub

    Public Sub New(var As VariantType)
      Me.New(var.Value)
    End Sub

    ''' <summary>
    ''' The chain runs DuplicateVariant, then the copy constructor, then the GH_Variant constructor,
    ''' which calls Duplicate on the wrapped value.
    ''' </summary>
    Public Overrides Function Duplicate() As IGH_Goo
      Return Me.DuplicateVariant
    End Function
    Public Function DuplicateVariant() As VariantType
      Return New VariantType(Me)
    End Function

    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return (Value IsNot Nothing)
      End Get
    End Property
    Public Overrides Function ToString() As String
      If Value Is Nothing Then
        Return "Null"
      End If
      Return String.Format("{0}: {1}", Me.Value.Type, Me.Value.ToString)
    End Function

    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Grasshopper表达式中使用的变量类型"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Variant"
      End Get
    End Property
    Public Overrides Function CastFrom(source As Object) As Boolean

      ' Unlike the constructor, a successful cast stores the converted variant as it is. When the
      ' cast fails, Value is left unchanged.
      Dim var As GH_Variant = GH_Convert.ToVariant(source)
      If var Is Nothing Then Return False

      Value = var
      Return True

    End Function
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' The cast succeeds only when T can hold a GH_Variant, such as GH_Variant or Object; for
      ' String it returns False. On success the stored variant itself is handed out, and it may be
      ' Nothing.
      If GetType(T).IsAssignableFrom(GetType(GH_Variant)) Then
        target = CType(CObj(Value), T)
        Return True
      End If

      Return False

    End Function

  End Class
End Namespace
