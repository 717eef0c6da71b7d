Imports Grasshopper.Kernel

''' <summary>
''' Supplies the descriptive metadata Grasshopper reads for this component library by overriding
''' GH_AssemblyInfo properties; each getter returns a fixed value and holds no state.
''' </summary>
Public Class VectorComponentsInfo
  Inherits GH_AssemblyInfo
  Public Overrides ReadOnly Property Name As String
    Get
      Return "向量电池"
    End Get
  End Property
  Public Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      ' The icon is read from the project's embedded resources, so a resource with this name must
      ' exist for the code to compile.
      Return My.Resources.VectorComponentsLibrary
    End Get
  End Property
  Public Overrides ReadOnly Property Description As String
    Get
      Return "提供关于点、向量和平面操作的电池"
    End Get
  End Property
  Public Overrides ReadOnly Property License As GH_LibraryLicense
    Get
      ' Reports the library's license category through the GH_LibraryLicense enumeration, here the
      ' commercial member.
      Return GH_LibraryLicense.commercial
    End Get
  End Property
  Public Overrides ReadOnly Property Version As String
    Get
      Return "1.0.0.0"
    End Get
  End Property
  Public Overrides ReadOnly Property Id As System.Guid
    Get
      ' Grasshopper identifies this library by this Id; changing it makes the library a
      ' different one.
      Return New System.Guid("{6029726D-3429-42ad-8023-62E9C9CF94EC}")
    End Get
  End Property
  Public Overrides ReadOnly Property AuthorName As String
    Get
      Return "Example Software & Associates (示例作者 译)"
    End Get
  End Property
  Public Overrides ReadOnly Property AuthorContact As String
    Get
      Return "http://www.grasshopper3d.com (translator@mail.example)"
    End Get
  End Property
End Class
