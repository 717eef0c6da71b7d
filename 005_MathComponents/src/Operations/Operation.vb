Imports System.Reflection
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Operations
''' <summary>
''' A binary operation on quick-cast values. Each subclass holds one shared function per operand
''' pair, named by the pair (IntegerInteger, MatrixVector...) and typed by its goo parameters;
''' Perform looks the pair up by the operands' types, swaps them when the operation allows it, and
''' otherwise widens the operands (boolean, integer, number, complex) until a function fits.
''' </summary>
Public MustInherit Class Operation
    Private ReadOnly _name As String
    Private ReadOnly _commutative As Boolean
    Private ReadOnly _table As New Dictionary(Of Tuple(Of Type, Type), OperatorDelegate)

    Protected Sub New(name As String, commutative As Boolean)
        _name = name
        _commutative = commutative
        For Each m In Me.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Static)
            Dim ps = m.GetParameters()
            If ps.Length <> 2 OrElse Not GetType(IGH_QuickCast).IsAssignableFrom(m.ReturnType) Then Continue For
            Dim method = m
            _table(Tuple.Create(ps(0).ParameterType, ps(1).ParameterType)) =
                Function(a, b)
                    Try
                        Return DirectCast(method.Invoke(Nothing, New Object() {a, b}), IGH_QuickCast)
                    Catch ex As TargetInvocationException
                        Throw ex.InnerException
                    End Try
                End Function
        Next
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>Combines a and b into result; returns Nothing on success, else the reason it failed.</summary>
    Public Function Perform(a As IGH_QuickCast, b As IGH_QuickCast, ByRef result As IGH_QuickCast) As String
        result = Nothing
        If a Is Nothing OrElse b Is Nothing Then Return _name & "需要两个值"
        Dim la = Widen(a), lb = Widen(b)
        ' Fewest widening steps first, the left operand before the right.
        For level = 0 To la.Count + lb.Count - 2
            For i = Math.Min(level, la.Count - 1) To 0 Step -1
                Dim j = level - i
                If j >= lb.Count Then Continue For
                Dim op = Find(la(i).GetType(), lb(j).GetType())
                If op Is Nothing Then Continue For
                Try
                    result = op(la(i), lb(j))
                    Return Nothing
                Catch ex As Exception
                    result = Nothing
                    Return ex.Message
                End Try
            Next
        Next
        Return String.Format("{0}是未定义的[{1}]和[{2}]", _name, TypeName(a), TypeName(b))
    End Function

    Private Function Find(ta As Type, tb As Type) As OperatorDelegate
        Dim op As OperatorDelegate = Nothing
        If _table.TryGetValue(Tuple.Create(ta, tb), op) Then Return op
        If _commutative AndAlso _table.TryGetValue(Tuple.Create(tb, ta), op) Then
            Dim swapped = op
            Return Function(a, b) swapped(b, a)
        End If
        Return Nothing
    End Function

    Private Shared Function TypeName(q As IGH_QuickCast) As String
        Dim goo = TryCast(q, IGH_Goo)
        Return If(goo Is Nothing, q.GetType().Name, goo.TypeName)
    End Function

    ''' <summary>The value and its wider forms: boolean to integer to number to complex.</summary>
    Private Shared Function Widen(q As IGH_QuickCast) As List(Of IGH_QuickCast)
        Dim list As New List(Of IGH_QuickCast) From {q}
        Do
            Dim last = list(list.Count - 1)
            If TypeOf last Is GH_Boolean Then
                list.Add(New GH_Integer(If(DirectCast(last, GH_Boolean).Value, 1, 0)))
            ElseIf TypeOf last Is GH_Integer Then
                list.Add(New GH_Number(DirectCast(last, GH_Integer).Value))
            ElseIf TypeOf last Is GH_Number Then
                list.Add(New GH_ComplexNumber(New Complex(DirectCast(last, GH_Number).Value, 0)))
            Else
                Return list
            End If
        Loop
    End Function

    ''' <summary>
    ''' Quick-cast values of the items: text is evaluated as an expression (or read as a point);
    ''' items that give no value are left out, so the list may come back shorter.
    ''' </summary>
    Public Shared Function GooToQuickType(goo As List(Of IGH_Goo)) As List(Of IGH_QuickCast)
        Dim list As New List(Of IGH_QuickCast)
        For Each g In goo
            Dim q As IGH_QuickCast = Nothing
            If TypeOf g Is GH_String Then
                q = OperatorComponents.AbstractGenericOperator.StringToQC(DirectCast(g, GH_String).Value)
                Dim p As New GH_Point()
                If q Is Nothing AndAlso p.CastFrom(g) Then q = p
            ElseIf TypeOf g Is IGH_QuickCast Then
                q = DirectCast(g, IGH_QuickCast)
            End If
            If q IsNot Nothing Then list.Add(q)
        Next
        Return list
    End Function

    Public Shared Function ToRowMatrix(c As Complex) As Matrix
        Return Row(c.Real, c.Imaginary)
    End Function
    Public Shared Function ToColumnMatrix(c As Complex) As Matrix
        Return Column(c.Real, c.Imaginary)
    End Function
    Public Shared Function ToRowMatrix(v As Vector3d) As Matrix
        Return Row(v.X, v.Y, v.Z)
    End Function
    Public Shared Function ToColumnMatrix(v As Vector3d) As Matrix
        Return Column(v.X, v.Y, v.Z)
    End Function
    Public Shared Function ToRowMatrix(p As Point3d) As Matrix
        Return Row(p.X, p.Y, p.Z)
    End Function
    Public Shared Function ToColumnMatrix(p As Point3d) As Matrix
        Return Column(p.X, p.Y, p.Z)
    End Function

    Private Shared Function Row(ParamArray values As Double()) As Matrix
        Dim m As New Matrix(1, values.Length)
        For j = 0 To values.Length - 1
            m(0, j) = values(j)
        Next
        Return m
    End Function
    Private Shared Function Column(ParamArray values As Double()) As Matrix
        Dim m As New Matrix(values.Length, 1)
        For i = 0 To values.Length - 1
            m(i, 0) = values(i)
        Next
        Return m
    End Function

    ''' <summary>The transform with the entries of a 4x4 matrix.</summary>
    Public Shared Function MatrixToTransform(m As Matrix) As Transform
        Dim x As New Transform(1.0)
        For i = 0 To 3
            For j = 0 To 3
                x(i, j) = m(i, j)
            Next
        Next
        Return x
    End Function
End Class
End Namespace
