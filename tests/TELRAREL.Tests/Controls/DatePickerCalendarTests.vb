Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports Xunit

Public Class DatePickerCalendarTests
    <Fact>
    Public Sub DayPastTheLimitPickedInTheCalendarIsHeldAtTheLimitAndClosesIt()
        ' These flags reach the non-public month_calendar field and Control's protected
        ' OnMouseDown and OnMouseUp.
        Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        ' MaxValue is 14 March 2024 and the value starts on 10 March, so the calendar opens on
        ' March and the 15th is the first day past the limit.
        Using form As New Form, box As New DatePicker With {.MaxValue = New Date(2024, 3, 14), .Value = New Date(2024, 3, 10)}
            form.Controls.Add(box)
            ' Showing the form gives the controls handles and sizes, which the click position and
            ' HitTest depend on.
            form.Show()
            Dim picker = box.Controls.OfType(Of System.Windows.Forms.DateTimePicker).Single
            Dim calendar = CType(GetType(System.Windows.Forms.DateTimePicker).GetField("month_calendar", flags).GetValue(picker), MonthCalendar)
            Dim onMouseDown = GetType(Control).GetMethod("OnMouseDown", flags), onMouseUp = GetType(Control).GetMethod("OnMouseUp", flags)
            ' A click on the picker's arrow drops the calendar down; then 15 March, a day past the limit, is clicked.
            onMouseDown.Invoke(picker, {New MouseEventArgs(MouseButtons.Left, 1, picker.Width - 5, picker.Height \ 2, 0)})
            Assert.True(calendar.Visible)
            ' Every point of the calendar is scanned for the first one whose hit test is the date
            ' 15 March, so the click lands on that day whatever the layout.
            Dim day = (From x In Enumerable.Range(0, calendar.Width) From y In Enumerable.Range(0, calendar.Height)
                       Let hit = calendar.HitTest(x, y) Where hit.HitArea = MonthCalendar.HitArea.Date AndAlso hit.Time = New Date(2024, 3, 15)
                       Select New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)).First
            onMouseDown.Invoke(calendar, {day})
            onMouseUp.Invoke(calendar, {day})
            ' The picked day is held at MaxValue, and the click also closes the calendar.
            Assert.Equal(New Date(2024, 3, 14), box.Value.Value)
            Assert.False(calendar.Visible)
        End Using
    End Sub
End Class
