Namespace OperatorComponents
''' <summary>
''' Provides static methods for comparing real numbers. Large numbers and infinity can be compared properly.
''' </summary>
Friend Class InfinityComparer
  ''' <summary>
  ''' Compare two real numbers A and B and return whether they are equal, or whether one is larger than the other.
  ''' </summary>
  ''' <param name="A">Any real number.</param>
  ''' <param name="B">Any real number.</param>
  ''' <returns>An enumeration value that describes the relation between A and B.</returns>
  Public Shared Function Compare(A As Double, B As Double) As NumberComparison
    ' Checked first so that finite equal values and same-signed infinities return at once. NaN is
    ' never equal, so it falls through to the next check.
    If A = B Then Return NumberComparison.AEqualToB

    '' Evaluate 'not comparable' results
    If Double.IsNaN(A) OrElse Double.IsNaN(B) Then Return NumberComparison.NotComparable

    '' Deal with infinity
    If Double.IsInfinity(A) Then
      ' A is infinite here and B is not the same infinity, so the sign of A alone settles the
      ' result.
      If Double.IsPositiveInfinity(A) Then
        If Double.IsPositiveInfinity(B) Then Return NumberComparison.AEqualToB
        Return NumberComparison.ALargerThanB
      ElseIf Double.IsNegativeInfinity(A) Then
        If Double.IsNegativeInfinity(B) Then Return NumberComparison.AEqualToB
        Return NumberComparison.ASmallerThanB
      End If
    End If
    ' From here on A is finite, so the sign of an infinite B settles the result.
    If Double.IsInfinity(B) Then
      If Double.IsPositiveInfinity(B) Then
        If Double.IsPositiveInfinity(A) Then Return NumberComparison.AEqualToB
        Return NumberComparison.ASmallerThanB
      ElseIf Double.IsNegativeInfinity(B) Then
        If Double.IsNegativeInfinity(A) Then Return NumberComparison.AEqualToB
        Return NumberComparison.ALargerThanB
      End If
    End If

    '' Do the actual comparisons.
    If A < B Then Return NumberComparison.ASmallerThanB
    ' Both values are finite, distinct and not NaN at this point, so anything that is not smaller
    ' is larger.
    Return NumberComparison.ALargerThanB
  End Function
End Class
End Namespace
