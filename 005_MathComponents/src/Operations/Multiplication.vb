' Multiplication rules for pairs of Grasshopper value types, written as shared functions with one
' function for each operand type pair. Each function returns a newly wrapped result or throws when
' the operand shapes don't fit. A single shared instance represents the operation and is built
' through the base Operation constructor. Scalar pairs multiply directly, widening integers and
' reals to double or complex as needed. Matrix products with vectors, points or complex numbers
' choose a row, column or full 4x4 transform form from the matrix size, and colours multiply per
' channel.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace Operations
Public Class Multiplication
    Inherits Operation

    'singleton implepattern
    Public Shared ReadOnly Property Instance As Multiplication 'expose singleton implementation to be a property
        Get
            Return _Instance
        End Get
    End Property
    ''' <summary>
    ''' This object is created once when the type is initialized, and Instance returns it every
    ''' time.
    ''' </summary>
    Private Shared _Instance As New Multiplication 'singleton private static storage
    ''' <summary>
    ''' The constructor is private, so no other instance can be made from outside the class.
    ''' </summary>
    Private Sub New() 'private modifer
        MyBase.New("乘法", True)
    End Sub

    Public Shared Function IntegerInteger(ByVal a As GH_Integer, ByVal b As GH_Integer) As GH_Integer
        ' The product of two Integers stays an Integer and is not widened to Long.
        Return New GH_Integer(a.Value * b.Value)
    End Function

    Public Shared Function FloatFloat(ByVal a As GH_Number, ByVal b As GH_Number) As GH_Number
        Return New GH_Number(a.Value * b.Value)
    End Function

    Public Shared Function ComplexComplex(ByVal a As GH_ComplexNumber, ByVal b As GH_ComplexNumber) As GH_ComplexNumber
        Return New GH_ComplexNumber(a.Value * b.Value)
    End Function

    ''' <summary>
    ''' The result is always a number.
    ''' </summary>
    Public Shared Function FloatInteger(ByVal a As GH_Number, ByVal b As GH_Integer) As GH_Number
        ' The integer is widened before multiplying, so 2.5 times 3 gives 7.5.
        Return New GH_Number(a.Value * b.Value)
    End Function

    Public Shared Function ComplexInteger(ByVal a As GH_ComplexNumber, ByVal b As GH_Integer) As GH_ComplexNumber
        ' The integer becomes a complex number with a zero imaginary part, so (1+2i) times 3 gives
        ' 3+6i.
        Return New GH_ComplexNumber(a.Value * New Grasshopper.Kernel.Types.Complex(b.Value, 0))
    End Function

    Public Shared Function ComplexFloat(ByVal a As GH_ComplexNumber, ByVal b As GH_Number) As GH_ComplexNumber
        ' The real number becomes a complex number with a zero imaginary part, giving the same
        ' scaling as the integer case.
        Return New GH_ComplexNumber(a.Value * New Grasshopper.Kernel.Types.Complex(b.Value, 0))
    End Function

    Public Shared Function [MatrixMatrix](ByVal a As GH_Matrix, ByVal b As GH_Matrix) As GH_Matrix
        'Get the matrixes
        Dim ma As Matrix = a.Value
        Dim mb As Matrix = b.Value

        'Check size
        If (ma.ColumnCount <> mb.RowCount) Then
            Throw New Exception("矩阵乘法仅定义于A中的列数与B中的行数相匹配时。")
        End If

        'ok:parallel tedy zkusme to spocitat
        Return New GH_Matrix(ma * mb)
    End Function

    Public Shared Function MatrixInteger(ByVal a As GH_Matrix, ByVal b As GH_Integer) As GH_Matrix
        ' A factor of 1 returns the input object itself rather than a copy. Any other value goes
        ' through MatrixFloat as a double.
        If (b.Value = 1) Then
            Return a
        Else
            Return MatrixFloat(a, New GH_Number(b.Value))
        End If
    End Function

    Public Shared Function MatrixFloat(ByVal a As GH_Matrix, ByVal b As GH_Number) As GH_Matrix
        ' The test is exact equality, so a factor of 1.0000001 still takes the scaling path.
        If (b.Value.Equals(1.0)) Then
            Return a
        Else
            ' The matrix is duplicated first so the scaling loop leaves the input matrix
            ' unchanged.
            Dim m As Matrix = a.Value.Duplicate
            For i As Integer = 0 To m.RowCount - 1
                For j As Integer = 0 To m.ColumnCount - 1
                    m(i, j) = m(i, j) * b.Value
                Next
            Next
            Return New GH_Matrix(m)
        End If
    End Function

    Public Shared Function MatrixComplex(ByVal a As GH_Matrix, ByVal b As GH_ComplexNumber) As GH_Matrix
        Dim m As Matrix = a.Value
        ' The column count picks the form of the complex operand: one column pairs with
        ' ToRowMatrix and two columns with ToColumnMatrix. Any other width throws.
        If (m.ColumnCount = 1) Then
            Dim cm As Matrix = ToRowMatrix(b.Value)
            Return New GH_Matrix(m * cm)
        ElseIf (m.ColumnCount = 2) Then
            Dim cm As Matrix = ToColumnMatrix(b.Value)
            Return New GH_Matrix(m * cm)
        Else
            Throw New Exception("仅含一列或两列的矩阵可以乘以复数。")
        End If
    End Function

    Public Shared Function ComplexMatrix(ByVal a As GH_ComplexNumber, ByVal b As GH_Matrix) As GH_Matrix
        Dim m As Matrix = b.Value
        ' This mirrors MatrixComplex, but branches on the row count and puts the complex form on
        ' the left of the product.
        If (m.RowCount = 1) Then
            Dim cm As Matrix = ToColumnMatrix(a.Value)
            Return New GH_Matrix(cm * m)
        ElseIf (m.RowCount = 2) Then
            Dim cm As Matrix = ToRowMatrix(a.Value)
            Return New GH_Matrix(cm * m)
        Else
            Throw New Exception("复数只能乘以一行或两行的矩阵")
        End If
    End Function

    Public Shared Function [MatrixVector](ByVal a As GH_Matrix, ByVal b As GH_Vector) As IGH_QuickCast
        Dim m As Matrix = a.Value
        'Case 1:jeden radku tudiz rada
        If (m.ColumnCount = 1) Then
            Dim vm As Matrix = ToRowMatrix(b.Value)
            Return New GH_Matrix(m * vm)
            'Case 2:jeden sloupecek
        ElseIf (m.ColumnCount = 3) Then
            Dim vm As Matrix = ToColumnMatrix(b.Value)
            Return New GH_Matrix(m * vm)
            'Case 3:cela transformacni matice
        ElseIf (m.RowCount = 4 AndAlso m.ColumnCount = 4) Then
            ' The 4x4 matrix is converted to a Rhino Transform and applied to a local copy of the
            ' vector. Vector3d is a structure, so b is not modified.
            Dim xform As Transform = MatrixToTransform(m)
            Dim v As Vector3d = b.Value
            v.Transform(xform)
            Return New GH_Vector(v)
        Else
            Throw New Exception("矩阵和向量的乘法仅为1xN，3xN和4x4矩阵定义。")
        End If
    End Function

    Public Shared Function VectorMatrix(ByVal a As GH_Vector, ByVal b As GH_Matrix) As IGH_QuickCast
        Dim m As Matrix = b.Value
        'Case 1:jeden radek: radkovy vektor
        If (m.RowCount = 1) Then
            Dim vm As Matrix = ToColumnMatrix(a.Value)
            Return New GH_Matrix(vm * m)
            'Case 2:jeden sloupec...
        ElseIf m.RowCount = 3 Then
            Dim vm As Matrix = ToRowMatrix(a.Value)
            Return New GH_Matrix(vm * m)
            'Case 3:cela transformacni matice
        ElseIf (m.RowCount = 4 AndAlso m.ColumnCount = 4) Then
            Dim xform As Transform = MatrixToTransform(m)
            Dim v As Vector3d = a.Value
            v.Transform(xform)
            Return New GH_Vector(v)
        Else
            Throw New Exception("向量和矩阵的乘法仅为Nx1，Nx3和4x4矩阵定义。")
        End If
    End Function

    Public Shared Function [MatrixPoint](ByVal a As GH_Matrix, ByVal b As GH_Point) As IGH_QuickCast
        Dim m As Matrix = a.Value
        'Case 1:je sloupec
        If (m.ColumnCount = 1) Then
            Dim pm As Matrix = ToRowMatrix(b.Value)
            Return New GH_Matrix(m * pm)
            'Case 2:je to sloupec
        ElseIf (m.ColumnCount = 3) Then
            Dim pm As Matrix = ToColumnMatrix(b.Value)
            Return New GH_Matrix(m * pm)
            'Case 3:transformationm atrix
        ElseIf (m.RowCount = 4 AndAlso m.ColumnCount = 4) Then
            Dim xform As Transform = MatrixToTransform(m)
            Dim p As Point3d = b.Value
            ' Point3d is a structure, so only the local copy is transformed and the input point is
            ' left untouched.
            p.Transform(xform)
            Return New GH_Point(p)
        Else
            Throw New Exception("矩阵和点的乘法仅为1xN，3xN和4x4矩阵定义。")
            'end if cases
        End If
    End Function

    Public Shared Function [PointMatrix](ByVal a As GH_Point, ByVal b As GH_Matrix) As IGH_QuickCast
        Dim m As Matrix = b.Value
        'Case 1:je to radek
        If (m.RowCount = 1) Then
            Dim pm As Matrix = ToColumnMatrix(a.Value)
            Return New GH_Matrix(pm * m)
            'Case 2:je to sloupec
        ElseIf (m.RowCount = 3) Then
            Dim pm As Matrix = ToRowMatrix(a.Value)
            Return New GH_Matrix(pm * m)
            'Case 3:je to transformacni matice
        ElseIf (m.RowCount = 4 AndAlso m.ColumnCount = 4) Then
            Dim xform As Transform = MatrixToTransform(m)
            Dim p As Point3d = a.Value
            p.Transform(xform)
            Return New GH_Point(p)
        Else
            Throw New Exception("点和矩阵的乘法仅为Nx1，Nx3和4x4矩阵定义。")
            'if each cases
        End If
    End Function

    Public Shared Function [VectorVector](ByVal a As GH_Vector, ByVal b As GH_Vector) As GH_Number
        ' In RhinoCommon, Vector3d times Vector3d is the dot product, so the result is a number.
        ' For example, (1,2,3) and (4,5,6) give 32.
        Return New GH_Number(a.Value * b.Value)
    End Function

    Public Shared Function PointPoint(ByVal a As GH_Point, ByVal b As GH_Point) As GH_Point
        ' The product is taken coordinate by coordinate, so (1,2,3) and (4,5,6) give (4,10,18).
        Return New GH_Point(New Point3d( _
            a.Value.X * b.Value.X, _
            a.Value.Y * b.Value.Y, _
            a.Value.Z * b.Value.Z _
        ))
    End Function

    Public Shared Function [PointVector](ByVal a As GH_Point, ByVal b As GH_Vector) As GH_Point
        ' Each vector component scales the matching point coordinate, and the result is a point.
        Return New GH_Point(New Point3d( _
            a.Value.X * b.Value.X, _
            a.Value.Y * b.Value.Y, _
            a.Value.Z * b.Value.Z _
        ))
    End Function

    Public Shared Function VectorNumber(ByVal a As GH_Vector, ByVal b As GH_Number) As GH_Vector
        Return New GH_Vector(a.Value * b.Value)
    End Function

    Public Shared Function VectorInteger(ByVal a As GH_Vector, ByVal b As GH_Integer) As GH_Vector
        ' CDbl selects the Vector3d-times-double scaling operator.
        Return New GH_Vector(a.Value * CDbl(b.Value))
    End Function

    Public Shared Function PointNumber(ByVal a As GH_Point, ByVal b As GH_Number) As GH_Point
        Return New GH_Point(a.Value * b.Value)
    End Function

    Public Shared Function PointInteger(ByVal a As GH_Point, ByVal b As GH_Integer) As GH_Point
        ' CDbl selects the Point3d-times-double operator, so every coordinate is scaled by the
        ' integer.
        Return New GH_Point(a.Value * CDbl(b.Value))
    End Function

    Public Shared Function [ColourColour](ByVal a As GH_Colour, ByVal b As GH_Colour) As GH_Colour

        '8-bit ARGB to float
        Dim r1 As Double = a.Value.R / 255
        Dim b1 As Double = a.Value.B / 255
        Dim g1 As Double = a.Value.G / 255
        Dim alpha1 As Double = a.Value.A / 255
        Dim r2 As Double = b.Value.R / 255
        Dim b2 As Double = b.Value.B / 255
        Dim g2 As Double = b.Value.G / 255
        Dim alpha2 As Double = b.Value.A / 255

        'Multiply as floats
        Dim blend As Double = (alpha1 * alpha2)
        Dim red As Double = (r1 * r2)
        Dim blue As Double = (b1 * b2)
        Dim green As Double = (g1 * g2)

        'float to 8-bit ARGB
        Dim rc As Integer = Convert.ToInt32(255 * red)
        Dim bc As Integer = Convert.ToInt32(255 * blue)
        Dim gc As Integer = Convert.ToInt32(255 * green)
        ' ColourFromARGB takes alpha, red, green and blue in that order, so the locals are passed
        ' in a different order from their declarations.
        Return ColourComponents.ColourUtil.ColourFromARGB(Convert.ToInt32(255 * blend), rc, gc, bc)
    End Function

    Public Shared Function [ColourNumber](ByVal a As GH_Colour, ByVal b As GH_Number) As GH_Colour

        'Product with scale
        Dim red As Double = (a.Value.R * b.Value)
        Dim blue As Double = (a.Value.B * b.Value)
        Dim green As Double = (a.Value.G * b.Value)
        ' Rounding here is to the nearest integer with midpoints to even, so 100.5 becomes 100 and
        ' 101.5 becomes 102.
        Dim rc As Integer = Convert.ToInt32(red)
        Dim bc As Integer = Convert.ToInt32(blue)
        Dim gc As Integer = Convert.ToInt32(green)
        Return ColourComponents.ColourUtil.ColourFromARGB(a.Value.A, rc, gc, bc)
    End Function

    Public Shared Function [ColourInteger](ByVal a As GH_Colour, ByVal b As GH_Integer) As GH_Colour

        'Obviously not the best way to do this, but why not?
        Dim red As Integer = (a.Value.R * b.Value)
        Dim blue As Integer = (a.Value.B * b.Value)
        Dim green As Integer = (a.Value.G * b.Value)
        Return ColourComponents.ColourUtil.ColourFromARGB(a.Value.A, red, green, blue)
    End Function

End Class
End Namespace
