' Component that breaks a text into its individual characters and also outputs the numeric code of
' each one. The two output lists run in parallel: item k of each list describes the same
' character.
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_TextToChars
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("字符", "Chars", "将文本打碎成单独的字符", "集合", "文本")
        End Sub

        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            ' Init code typed on the canvas becomes the text to split, which is the only input.
            AssignInitCodeToInputParameter(0, code)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.primary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringToChars_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{86503240-D884-43f9-9323-EFE30488A6E1}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要分割的文本。", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "C", "产生的字符", GH_ParamAccess.list)
            pManager.AddIntegerParameter("Unicode", "U", "字符的Unicode值", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim T As String = Nothing
            If Not DA.GetData(0, T) Then Return

            Dim C As New List(Of String)
            Dim U As New List(Of Integer)

            ' The loop walks UTF-16 code units, so a character outside the Basic Multilingual
            ' Plane produces two surrogate items rather than one.
            For Each _C As Char In T
                C.Add(_C)
                ' The character is added to C as a one-character string, and AscW gives its code
                ' unit value, so "A" yields "A" and 65.
                U.Add(AscW(_C))
            Next

            DA.SetDataList(0, C)
            DA.SetDataList(1, U)
        End Sub
    End Class
End Namespace
