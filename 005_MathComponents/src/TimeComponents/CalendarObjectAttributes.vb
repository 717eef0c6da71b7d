Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel

Namespace TimeComponents
  ''' <summary>
  ''' Canvas attributes of the calendar parameter: a month sheet of 7 by 6 day cells under a title
  ''' row, showing the month of the parameter's date.
  ''' </summary>
  Public Class CalendarObjectAttributes
    Inherits GH_Attributes(Of CalendarObject)

    Private Const CellSize As Single = 20.0F

    Public Sub New(owner As CalendarObject)
      MyBase.New(owner)
    End Sub

    Protected Overrides Sub Layout()
      Bounds = New RectangleF(Pivot, New SizeF(7 * CellSize, 7 * CellSize))
    End Sub

    ''' <summary>
    ''' The day of the shown month under a point of the sheet, or Nothing over the title row or an
    ''' empty cell.
    ''' </summary>
    Public Function DayAt(point As PointF) As Date?
      Dim col As Integer = CInt(Math.Floor((point.X - Bounds.X) / CellSize))
      Dim row As Integer = CInt(Math.Floor((point.Y - Bounds.Y) / CellSize)) - 1
      If col < 0 OrElse col > 6 OrElse row < 0 OrElse row > 5 Then Return Nothing
      Dim first As New Date(Owner.LocalDate.Year, Owner.LocalDate.Month, 1)
      Dim day As Integer = row * 7 + col - CInt(first.DayOfWeek) + 1
      If day < 1 OrElse day > Date.DaysInMonth(first.Year, first.Month) Then Return Nothing
      Return first.AddDays(day - 1)
    End Function

    ''' <summary>
    ''' A left click on a day cell picks that day and recomputes; the title row and empty cells
    ''' change nothing.
    ''' </summary>
    Public Overrides Function RespondToMouseDown(sender As GH_Canvas, e As GH_CanvasMouseEvent) As GH_ObjectResponse
      Dim day As Date? = DayAt(e.CanvasLocation)
      If e.Button <> MouseButtons.Left OrElse Not day.HasValue Then Return MyBase.RespondToMouseDown(sender, e)
      Owner.LocalDate = day.Value
      Owner.ExpireSolution(True)
      Return GH_ObjectResponse.Handled
    End Function
  End Class
End Namespace
