Imports Grasshopper.Kernel.Types

Namespace SetComponents
  ''' <summary>
  ''' A set of quick-cast values in insertion order. Two values are the same member when
  ''' QC_CompareTo finds them equal, so 2 and "2" or 2 and 2.0 count once.
  ''' </summary>
  Public Class IGH_QuickCastTable
    Private ReadOnly m_items As New List(Of IGH_QuickCast)

    Public Sub AddItem(item As IGH_QuickCast)
      m_items.Add(item)
    End Sub

    Public Function IsDefined(item As IGH_QuickCast) As Boolean
      For Each member As IGH_QuickCast In m_items
        If member.QC_CompareTo(item) = 0 Then Return True
      Next
      Return False
    End Function

    Public ReadOnly Property Items As List(Of IGH_QuickCast)
      Get
        Return m_items
      End Get
    End Property
  End Class
End Namespace
