' Component that outputs the character count of one text, counting a null text as length 0.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Namespace StringComponents
    Public Class Component_TextLength
        Inherits GH_Component

        Public Sub New()
            MyBase.New("文本长度", "Len", "获取一些文本的长度(字符数)", "集合", "文本")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return (CType((GH_Exposure.primary Or GH_Exposure.obscure), GH_Exposure))
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringLength_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{DCA05F6F-E3D9-42e3-B3BB-EB20363FB335}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("文本", "T", "要衡量的文本。", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddIntegerParameter("长度", "L", "字符数", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim t As String = Nothing

            If (Not DA.GetData(0, t)) Then Return

            ' A null text yields 0 rather than no output, so every item that reaches the solve
            ' gets a length.
            If (t Is Nothing) Then
                DA.SetData(0, 0)
            Else
                ' Length counts UTF-16 code units, so a character outside the Basic Multilingual
                ' Plane counts as 2.
                DA.SetData(0, t.Length)
            End If
        End Sub
    End Class
End Namespace
