Imports System.Windows.Forms
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports GH_IO.Serialization
Imports GH_IO.Types
Imports Rhino.Geometry

''' <summary>
''' Grasshopper data wrapper for a CoordinateMask value, which names the coordinates to use and
''' their order.
''' </summary>
Public Class CoordinateMaskType
  Inherits GH_Goo(Of CoordinateMask)

#Region " Constructors & Destructors "
  Public Sub New()
  End Sub
  Public Sub New(ByVal value As CoordinateMask)
    Me.Value = value
  End Sub
  Public Sub New(ByVal other As CoordinateMaskType)
    ' The enum value is copied, so the duplicate is independent of this instance.
    Me.m_value = other.m_value
  End Sub
#End Region

#Region " Duplication "
  ' Return a deep duplicate of this object.
  Public Overrides Function Duplicate() As IGH_Goo
    Return New CoordinateMaskType(Me)
  End Function
#End Region

#Region " General Properties "

  ' Gets a value indicating whether or not this type represents a valid mask.
  Public Overrides ReadOnly Property IsValid() As Boolean
    Get
      ' A mask whose integer value is 0 counts as invalid.
      Return (CInt(m_value) <> 0)
    End Get
  End Property

  ' Gets type description.
  Public Overrides ReadOnly Property TypeDescription() As String
    Get
      Return "点坐标的掩码"
    End Get
  End Property

  ' Gets type name.
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return "Coordinate Mask"
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return m_value.ToString()
  End Function
#End Region

#Region " Casting "
  ' This function tries to cast this object to something your type can be converted to.
  ' Target should point at an instance of the desired type.
  Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
    ' Cast request for the type itself?
    If GetType(Q).IsAssignableFrom(GetType(CoordinateMask)) Then
      ' Define cast from our type to CoordinateMask.
      Dim cast As Object = CType(Me.m_value, CoordinateMask)
      target = DirectCast(cast, Q)
      Return True
    End If

    ' Cast request for an int
    If GetType(Q).IsAssignableFrom(GetType(Int32)) Then
      Dim cast As Object = CType(Me.m_value, Int32)
      target = DirectCast(cast, Q)
      Return True
    End If


    ' If we reach this point, we couldn't cast to the desired type.
    Return False
  End Function

  ' This function converts other data into this type.
  ' <param name="source">A reference to an instance of the type you should convert from.</param>
  ' <returns>True on success, False on failure.</returns>
  Public Overrides Function CastFrom(ByVal source As Object) As Boolean
    ' We cannot cast from nothing.
    If source Is Nothing Then Return False

    ' Define cast from CoordinateMask to CoordinateMaskType
    If TypeOf source Is CoordinateMask Then
      Me.m_value = DirectCast(source, CoordinateMask)
      Return True
    End If

    ' Define a cast from an integer
    Dim nInt As Integer = 4
    If (GH_Convert.ToInt32(source, nInt, GH_Conversion.Both)) Then
      Try
        ' The integer is stored as the enum value without a range check, so 0 also converts.
        Me.m_value = CType(nInt, CoordinateMask)
        Return True
      Catch ex As Exception
      End Try
    End If

    ' Define a cast from a string
    Dim str As String = Nothing
    ' Case-insensitive x, y and z set the order by where they appear, and other characters are
    ' ignored. Example: "z, x" gives ZX and "yXz" gives YXZ. A repeated letter such as "xx"
    ' fails.
    If GH_Convert.ToString_Primary(source, str) Then
      ' Reset first, so an early return on a repeated letter leaves the value Unset.
      Me.m_value = CoordinateMask.Unset

      Dim idx_x As Integer = -1, idx_y As Integer = -1, idx_z As Integer = -1
      For i As Integer = 0 To str.Length - 1
        If str(i) = "x"c OrElse str(i) = "X"c Then
          If idx_x >= 0 Then Return False
          idx_x = i
        ElseIf str(i) = "y"c OrElse str(i) = "Y"c Then
          If idx_y >= 0 Then Return False
          idx_y = i
        ElseIf str(i) = "z"c OrElse str(i) = "Z"c Then
          If idx_z >= 0 Then Return False
          idx_z = i
        End If
      Next
      If idx_x < 0 Then
        If idx_y < 0 Then
          If idx_z < 0 Then
            Me.m_value = CoordinateMask.Unset
          Else ' Z
            Me.m_value = CoordinateMask.Z
          End If
        Else
          If idx_z < 0 Then
            Me.m_value = CoordinateMask.Y
          ElseIf idx_y < idx_z Then
            Me.m_value = CoordinateMask.YZ
          Else
            Me.m_value = CoordinateMask.ZY
          End If
        End If
      Else
        If idx_y < 0 Then
          If idx_z < 0 Then
            Me.m_value = CoordinateMask.X
          ElseIf idx_x < idx_z Then
            Me.m_value = CoordinateMask.XZ
          Else
            Me.m_value = CoordinateMask.ZX
          End If
        Else
          If idx_z < 0 Then
            If idx_x < idx_y Then
              Me.m_value = CoordinateMask.XY
            Else
              Me.m_value = CoordinateMask.YX
            End If
          Else
            If idx_x < idx_y AndAlso idx_y < idx_z Then
              Me.m_value = CoordinateMask.XYZ
            ElseIf idx_x < idx_z AndAlso idx_z < idx_y Then
              Me.m_value = CoordinateMask.XZY
            ElseIf idx_y < idx_x AndAlso idx_x < idx_z Then
              Me.m_value = CoordinateMask.YXZ
            ElseIf idx_y < idx_z AndAlso idx_z < idx_x Then
              Me.m_value = CoordinateMask.YZX
            ElseIf idx_z < idx_x AndAlso idx_x < idx_y Then
              Me.m_value = CoordinateMask.ZXY
            ElseIf idx_z < idx_y AndAlso idx_y < idx_x Then
              Me.m_value = CoordinateMask.ZYX
            End If
          End If
        End If
      End If
      ' A string with no axis letter fails here.
      Return Me.IsValid
    End If
    Return False
  End Function
#End Region

#Region " Serialization "
  ' Writes the mask to a file.
  Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
    writer.SetInt32("CMask", CInt(Me.m_value))
    Return True
  End Function

  ' Reads the mask from a file.
  Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
    ' An item named "Mask" is read as a bit set: 1 is X, 2 is Y and 4 is Z. For example 6 = 2 +
    ' 4 gives YZ. Only ascending orders can be expressed, and values outside 0-7 leave the value
    ' unchanged. If both keys exist, "Mask" wins.
    If reader.ItemExists("Mask") Then
      Dim type As Integer = 0
      reader.TryGetInt32("Mask", type)
      Select Case type
        Case 0
          Me.m_value = CoordinateMask.Unset
        Case 1
          Me.m_value = CoordinateMask.X
        Case 2
          Me.m_value = CoordinateMask.Y
        Case 4
          Me.m_value = CoordinateMask.Z
        Case 3
          Me.m_value = CoordinateMask.XY
        Case 5
          Me.m_value = CoordinateMask.XZ
        Case 6
          Me.m_value = CoordinateMask.YZ
        Case 7
          Me.m_value = CoordinateMask.XYZ
      End Select
    ElseIf reader.ItemExists("CMask") Then
      Dim type As Integer = 0
      reader.TryGetInt32("CMask", type)
      ' "CMask" holds the enum's integer exactly as Write stored it.
      Me.m_value = CType(type, CoordinateMask)
    End If
    Return True
  End Function
#End Region

End Class
