Imports System.IO
Imports Host

Public Class LibraryTests
    <Fact>
    Public Sub HostListsTheVisualBasicLibraries()
        Dim listing As New StringWriter()
        ' List writes the catalogue of loaded libraries, and each Visual Basic library must appear
        ' in it with its header line.
        HostSession.List(listing)
        Dim text = listing.ToString()
        Assert.Contains("library MathComponents:", text)
        Assert.Contains("library TriangulationComponents:", text)
        Assert.Contains("library VectorComponents:", text)
    End Sub
End Class
