Namespace OperatorComponents
  ''' <summary>
  ''' Result of comparing inputs A and B; zero means incomparable.
  ''' </summary>
  Public Enum NumberComparison
    NotComparable = 0  'Cannot cast both input parameters to numbers
    AEqualToB = 1
    ALargerThanB = 2
    ASmallerThanB = 3
  End Enum
End Namespace
