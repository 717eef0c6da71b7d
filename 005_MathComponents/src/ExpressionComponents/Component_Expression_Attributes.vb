Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes

Namespace ExpressionComponents
''' <summary>
''' Attributes of the expression component: a double-click on the component opens the expression
''' editor.
''' </summary>
Public Class Component_Expression_Attributes
    Inherits GH_ComponentAttributes

    Public Sub New(owner As Component_Expression)
        MyBase.New(owner)
    End Sub

    Public Overrides Function RespondToMouseDoubleClick(sender As GH_Canvas, e As GH_CanvasMouseEvent) As GH_ObjectResponse
        DirectCast(Owner, Component_Expression).ShowExpressionEditor()
        Return GH_ObjectResponse.Handled
    End Function
End Class
End Namespace
