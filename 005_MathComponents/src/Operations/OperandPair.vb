' Holds an ordered pair of quick-cast types and sorts pairs by the first type, using the second
' type only to break a tie.
Imports Grasshopper.Kernel.Types

Namespace Operations
Friend Structure OperandPair
    Implements IComparable(Of OperandPair)

    Private ReadOnly _typeA As GH_QuickCastType
    Private ReadOnly _typeB As GH_QuickCastType

    Public Sub New(a As GH_QuickCastType, b As GH_QuickCastType)
        _typeA = a
        _typeB = b
    End Sub

    ''' <summary>
    ''' Two pairs with equal first types are ordered solely by their second types.
    ''' </summary>
    Public Function CompareTo(other As OperandPair) As Integer Implements System.IComparable(Of OperandPair).CompareTo
        Dim result As Integer = Me._typeA.CompareTo(other._typeA)
        If result <> 0 Then Return result
        Return Me._typeB.CompareTo(other._typeB)
    End Function
End Structure
End Namespace
