' Describes the math components library to Grasshopper: display name, icon, description, license
' kind, version string and a fixed identifier.
Imports System.Drawing
Imports Grasshopper.Kernel

Public Class MathComponentsInfo
    Inherits GH_AssemblyInfo

    Public Overrides ReadOnly Property Name As String
        Get
            Return "数学电池"
        End Get
    End Property

    Public Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.MathComponentsLibrary
        End Get
    End Property

    Public Overrides ReadOnly Property Description As String
        Get
            Return "提供关于各种数学和程序化操作的电池"
        End Get
    End Property

    Public Overrides ReadOnly Property License As GH_LibraryLicense
        Get
            Return GH_LibraryLicense.supplied
        End Get
    End Property

    Public Overrides ReadOnly Property Version As String
        Get
            Return "1.0.0.0"
        End Get
    End Property

    ''' <summary>
    ''' Grasshopper tells plug-in libraries apart by this GUID, so changing it would make the
    ''' assembly look like a different library.
    ''' </summary>
    Public Overrides ReadOnly Property Id As Guid
        Get
            Return New Guid("{886F2422-B93F-4134-99C4-8A87BBAD5FC4}")
        End Get
    End Property

    Public Overrides ReadOnly Property AuthorName As String
        Get
            Return "Sample Vendor(示例译者 译)"
        End Get
    End Property

    Public Overrides ReadOnly Property AuthorContact As String
        Get
            Return "http://www.vendor.example (translator@mail.example)"
        End Get
    End Property
End Class
