Option Strict On
Option Explicit On
Imports System.Drawing
Imports Grasshopper.Kernel.Types

Namespace ColourComponents

  ''' <summary>
  ''' The class holds only shared helpers, and the private constructor stops instances from being
  ''' created.
  ''' </summary>
  Public NotInheritable Class ColourUtil
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Create GH_Colour object from ARGB components
    ''' </summary>
    ''' <param name="A">Alpha Component</param>
    ''' <param name="R">Red Component</param>
    ''' <param name="G">Green Component</param>
    ''' <param name="B">Blue Component</param>
    Public Shared Function ColourFromARGB(A As Integer, R As Integer, G As Integer, B As Integer) As GH_Colour
      ' Each channel is clamped into 0..255 because Color.FromArgb throws outside that range. For
      ' example, 300 becomes 255 and -5 becomes 0.
      A = Math.Min(A, 255)
      A = Math.Max(A, 0)
      R = Math.Min(R, 255)
      R = Math.Max(R, 0)
      G = Math.Min(G, 255)
      G = Math.Max(G, 0)
      B = Math.Min(B, 255)
      B = Math.Max(B, 0)

      Dim col As Color = Color.FromArgb(A, R, G, B)
      Return New GH_Colour(col)
    End Function

    ''' <summary>
    ''' Create GH_Colour object from ARGB components
    ''' </summary>
    ''' <param name="A">Alpha Component</param>
    ''' <param name="R">Red Component</param>
    ''' <param name="G">Green Component</param>
    ''' <param name="B">Blue Component</param>
    Public Shared Function ColourFromARGB(A As Double, R As Double, G As Double, B As Double) As GH_Colour
      ' Fractional channels map 0..1 onto 0..255. Convert.ToInt32 rounds half to even, so 0.5
      ' gives 127.5 and then 128.
      Dim a0 As Integer = Convert.ToInt32(A * 255.0)
      Dim r0 As Integer = Convert.ToInt32(R * 255.0)
      Dim g0 As Integer = Convert.ToInt32(G * 255.0)
      Dim b0 As Integer = Convert.ToInt32(B * 255.0)

      ' Clamping happens after scaling, so 1.2 gives 306 and then 255.
      a0 = Math.Min(a0, 255)
      a0 = Math.Max(a0, 0)
      r0 = Math.Min(r0, 255)
      r0 = Math.Max(r0, 0)
      g0 = Math.Min(g0, 255)
      g0 = Math.Max(g0, 0)
      b0 = Math.Min(b0, 255)
      b0 = Math.Max(b0, 0)

      Dim col As Color = Color.FromArgb(a0, r0, g0, b0)
      Return New GH_Colour(col)
    End Function

  End Class


End Namespace
