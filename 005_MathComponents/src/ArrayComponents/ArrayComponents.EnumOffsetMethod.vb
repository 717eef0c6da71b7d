' Lists five offset handling modes, each with a fixed integer value.
Namespace ArrayComponents
  Friend Enum OffsetMethod
    None = 0
    Cull = 1
    Wrap = 2
    Clip = 3
    Flip = 4
  End Enum
End Namespace
