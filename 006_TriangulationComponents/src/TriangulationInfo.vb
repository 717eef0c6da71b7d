Imports System
Imports System.Drawing
Imports Grasshopper.Kernel

''' <summary>
''' 通过使用GH_AssemblyInfo类，您可以提供更多的项目信息
''' 在Grasshopper组件资源管理器中显示。
''' </summary>
Public Class TriangulationInfo
    Inherits GH_AssemblyInfo

    Public Overrides ReadOnly Property Description As String
        Get
            Return "提供用于三角剖分和点集分析的电池"
        End Get
    End Property

    Public Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.TriangulationComponentsLibrary 'Return a 24x24 pixels bitmap to represent this GHA library.
        End Get
    End Property

    Public Overrides ReadOnly Property License As GH_LibraryLicense
        Get
            Return CType(7, GH_LibraryLicense)
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "三角剖分电池"
        End Get
    End Property
    ''' <summary>
    ''' This is a literal string, so it has to be updated by hand for each release.
    ''' </summary>
    Public Overrides ReadOnly Property Version As String
        Get
            Return "1.0.0.0"
        End Get
    End Property

    ''' <summary>
    ''' This Guid identifies the whole library to Grasshopper and must stay constant between builds.
    ''' </summary>
    Public Overrides ReadOnly Property Id As Guid
        Get
            Return New Guid("{49C4CB5E-6C87-439f-9582-32BA2F3C367D}")
        End Get
    End Property

    Public Overrides ReadOnly Property AuthorName As String
        Get
            'Return the author(s) of this library
            Return "Example Software Ltd.(示例 译)"
        End Get
    End Property

    Public Overrides ReadOnly Property AuthorContact As String
        Get
            'Return the details on how to contact the author(s) of this library
            Return "http://www.plugin-author.example (translator@mail.example)"
        End Get
    End Property
End Class
