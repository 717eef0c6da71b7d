' Display attributes that copy each input's nickname onto the output at the same index before
' every layout.
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes

Namespace ArrayComponents
Public Class Component_SortListAttributes_OBSOLETE
    Inherits GH_ComponentAttributes

    Public Sub New(ByVal comp As IGH_Component)
        MyBase.new(comp)
    End Sub

    ''' <summary>
    ''' Outputs are indexed by the input count, so the owner needs at least as many outputs as
    ''' inputs.
    ''' </summary>
    Protected Overrides Sub Layout()
        For i = 0 To Owner.Params.Input.Count - 1
            Owner.Params.Output(i).NickName = Owner.Params.Input(i).NickName
        Next

        MyBase.Layout()
    End Sub
End Class
End Namespace
