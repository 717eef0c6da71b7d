Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Operations
''' <summary>
''' Singleton holding one shared function per operand pair of the sum; the operands may swap.
''' </summary>
Public Class Addition
    Inherits Operation

    ''' <summary>
    ''' The base constructor builds the lookup table for this shared single instance from every
    ''' public shared function that takes two parameters and returns a quick-cast value, keyed by
    ''' its two parameter types.
    ''' </summary>
    Public Shared ReadOnly Property Instance As New Addition

    Private Sub New()
        ' True marks the sum as commutative, so a vector plus a point finds PointVector with the
        ' operands swapped.
        MyBase.New("加法", True)
    End Sub

    ''' <summary>A sum past the integer range becomes a number.</summary>
    Public Shared Function IntegerInteger(a As GH_Integer, b As GH_Integer) As IGH_QuickCast
        ' Converting to Long before adding keeps the sum exact: 2147483647 + 1 gives 2147483648,
        ' which is past Integer.MaxValue and comes back as a GH_Number.
        Dim r As Long = CLng(a.Value) + b.Value
        If r < Integer.MinValue OrElse r > Integer.MaxValue Then Return New GH_Number(r)
        Return New GH_Integer(CInt(r))
    End Function

    Public Shared Function FloatFloat(a As GH_Number, b As GH_Number) As GH_Number
        Return New GH_Number(a.Value + b.Value)
    End Function

    Public Shared Function ComplexComplex(a As GH_ComplexNumber, b As GH_ComplexNumber) As GH_ComplexNumber
        Return New GH_ComplexNumber(New Complex(a.Value.Real + b.Value.Real, a.Value.Imaginary + b.Value.Imaginary))
    End Function

    Public Shared Function MatrixMatrix(a As GH_Matrix, b As GH_Matrix) As GH_Matrix
        Dim ma As Matrix = a.Value, mb As Matrix = b.Value
        ' Perform catches this exception and returns its message as the failure reason.
        If ma.RowCount <> mb.RowCount OrElse ma.ColumnCount <> mb.ColumnCount Then
            Throw New Exception("矩阵加法仅定义于两个矩阵大小相同时。")
        End If
        ' Duplicate gives a matrix of the right size without altering a's value, and the loop then
        ' overwrites every entry.
        Dim m As Matrix = ma.Duplicate()
        For i = 0 To m.RowCount - 1
            For j = 0 To m.ColumnCount - 1
                m(i, j) = ma(i, j) + mb(i, j)
            Next
        Next
        Return New GH_Matrix(m)
    End Function

    Public Shared Function PointPoint(a As GH_Point, b As GH_Point) As GH_Point
        Return New GH_Point(a.Value + b.Value)
    End Function

    Public Shared Function PointVector(a As GH_Point, b As GH_Vector) As GH_Point
        Return New GH_Point(a.Value + b.Value)
    End Function

    Public Shared Function VectorVector(a As GH_Vector, b As GH_Vector) As GH_Vector
        Return New GH_Vector(a.Value + b.Value)
    End Function

    ''' <summary>Channel-wise sum, each channel clamped to 255.</summary>
    Public Shared Function ColourColour(a As GH_Colour, b As GH_Colour) As GH_Colour
        ' CInt widens the byte channels before adding, so 200 + 100 reaches ColourFromARGB as 300
        ' rather than overflowing a byte.
        Return ColourComponents.ColourUtil.ColourFromARGB(CInt(a.Value.A) + b.Value.A, CInt(a.Value.R) + b.Value.R, CInt(a.Value.G) + b.Value.G, CInt(a.Value.B) + b.Value.B)
    End Function
End Class
End Namespace
