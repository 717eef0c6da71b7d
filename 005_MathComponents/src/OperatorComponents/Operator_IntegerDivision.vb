' Divides integer A by integer B with Visual Basic's \ operator, giving a whole-number result.
' Nothing is output when either input is missing. A zero divisor also produces no output, only an
' error message. The init code fills the second input, B.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Namespace OperatorComponents
Public Class Operator_IntegerDivision
    Inherits GH_Component
    Implements IGH_InitCodeAware

    Public Sub New()
        MyBase.New("整除", "A\B", "数学整除", "数学", "运算符")
    End Sub

    Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
        Me.AssignInitCodeToInputParameter(1, code)
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.IntegerDivision_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{54DB2568-3441-4ae2-BCEF-92C4CC608E11}")
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Combines the secondary and obscure flags.
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        pManager.AddIntegerParameter("A", "A", "要被除的项(被除数)", GH_ParamAccess.item)
        pManager.AddIntegerParameter("B", "B", "要用来除的项(除数)", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        pManager.AddIntegerParameter("结果", "R", "整除的结果", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim a, b As Integer
        ' Preset to zero so both variables hold a value before GetData fills them.
        a = 0 : b = 0
        ' AndAlso skips reading B when A is missing, and then the iteration sets no output.
        If DA.GetData(0, a) AndAlso DA.GetData(1, b) Then
            If b = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "除数为零")
            Else
                ' \ truncates toward zero: 7\2 = 3 and -7\2 = -3.
                DA.SetData(0, a \ b)
            End If
        End If
    End Sub
End Class
End Namespace
