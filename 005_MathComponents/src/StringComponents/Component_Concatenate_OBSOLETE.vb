' Hidden two-input component that appends text B to text A and outputs the single combined string.
' Unlike the variable-input concatenation component it has fixed inputs and no separator, and
' neither input is optional.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace StringComponents
    Public Class Component_Concatenate_OBSOLETE
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("连接", "Concat", "Concatenate two fragments of text", "集合", "文本")
        End Sub

        ''' <summary>
        ''' Init code typed on the canvas sets the second input, the text to append.
        ''' </summary>
        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.StringConcatenation_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{01CBD6E3-CCBE-4c24-BAEB-46E10553E18B}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddTextParameter("起始", "A", "Text to append to.", GH_ParamAccess.item)
            pManager.AddTextParameter("末尾", "B", "Text to append.", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddTextParameter("结果", "R", "Resulting text consisting of A+B", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim A As String = Nothing
            Dim B As String = Nothing
            ' If either input fails to supply data, the solve ends with no result.
            If (Not DA.GetData(0, A)) Then Return
            If (Not DA.GetData(1, B)) Then Return

            ' String.Format formats a null argument as empty, so a null A or B contributes
            ' nothing; A="ab" and B="cd" give "abcd".
            DA.SetData(0, String.Format("{0}{1}", A, B))
        End Sub
    End Class
End Namespace
