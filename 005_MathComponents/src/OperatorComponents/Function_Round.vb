' Rounds one number three ways and outputs each as an Integer: to the nearest value with halves
' going away from zero, down with floor, and up with ceiling. Nothing is output when the input is
' empty.
Imports Grasshopper.Kernel

Namespace OperatorComponents
Public Class Function_Round
    Inherits GH_Component

    Sub New()
        MyBase.New("取整", "取整", _
                   "将浮点数值取整", _
                   "数学", "实用")
    End Sub
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
        Get
            Return My.Resources.Round_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{A50C4A3B-0177-4c91-8556-DB95DE6C56C8}")
        End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("数值", "x", "要取整的数值", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("最近的", "N", "x的最近整数", GH_ParamAccess.item)
        pManager.AddIntegerParameter("最低", "F", "第一个小于或等于x的整数", GH_ParamAccess.item)
        pManager.AddIntegerParameter("最高", "C", "第一个大于或等于x的整数", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim d0 As Double = 0
        If DA.GetData(0, d0) Then
            ' AwayFromZero makes 2.5 give 3 and -2.5 give -3, where the default banker's rounding
            ' would give 2 and -2.
            DA.SetData(0, CInt(Math.Round(d0, MidpointRounding.AwayFromZero)))
            ' For -2.5, floor gives -3 and ceiling gives -2. For a whole value such as 4, all
            ' three outputs are 4.
            DA.SetData(1, CInt(Math.Floor(d0)))
            DA.SetData(2, CInt(Math.Ceiling(d0)))
        End If

    End Sub

End Class

End Namespace
