Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Xunit

Public Class DialogsTests
    ''' <summary>
    ''' A bare concrete MainFormBase, used only when no earlier test has set App.MainForm.
    ''' </summary>
    Private Class TestMainForm : Inherits MainFormBase
    End Class

    ''' <summary>A dialog designed 300 wide whose view lays out a column 450 wide.</summary>
    Private Class WideScreen : Inherits Configuration
        ''' <summary>
        ''' These are Shared because the framework builds the screen from its type. PostShowScreen
        ''' writes both rectangles, and the test reads them after OpenDialog returns.
        ''' </summary>
        Public Shared ColumnBounds, DialogBounds As Rectangle
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            ClearAbortAndClose()
            ' The design size of 300 by 200 is narrower than the 450-wide column the view lays
            ' out.
            DialogWidth = 300 : DialogHeight = 200
        End Sub
        Public Overrides Function GetScreenView() As LayoutPanel
            Dim section As New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 100}
            section.AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450})
            Return New LayoutPanel(New List(Of ViewSection) From {section})
        End Function
        Public Overrides Sub PostShowScreen()
            ' Takes the first control of the ScreenPanel's first control as the laid-out column.
            ' Both rectangles are converted to screen coordinates so they can be compared in one
            ' frame.
            Dim column = DialogForm.ScreenPanel.Controls(0).Controls(0)
            ColumnBounds = column.RectangleToScreen(column.ClientRectangle)
            DialogBounds = DialogForm.RectangleToScreen(DialogForm.ClientRectangle)
            ' Setting DialogResult on a modal form closes it, so OpenDialog returns as soon as the
            ' bounds have been recorded.
            DialogForm.DialogResult = DialogResult.OK
        End Sub
    End Class

    <Fact>
    Public Sub DialogShowsTheWholeOfAViewWiderThanItsDesign()
        If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
        App.MainForm.OpenDialog(GetType(WideScreen), Nothing)
        ' Passes only if the dialog grew enough to contain the whole 450-wide column.
        Assert.True(WideScreen.DialogBounds.Contains(WideScreen.ColumnBounds), $"{WideScreen.ColumnBounds} outside {WideScreen.DialogBounds}")
    End Sub

    <Fact>
    Public Sub DatePickerMonthShownByNameTakesUpAndATypedMonth()
        Using box As New DatePicker With {.Value = New Date(2024, 3, 15)}
            Dim picker = box.Controls.OfType(Of System.Windows.Forms.DateTimePicker).Single
            ' Control.OnKeyDown is protected, so it is called through reflection. This feeds keys
            ' straight to the inner picker without giving it focus.
            Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' Right selects the day, Right again the month.
            For Each key In {Keys.Right, Keys.Right, Keys.Up}
                onKeyDown.Invoke(picker, {New KeyEventArgs(key)})
            Next
            ' Up on the selected month moves March to April and keeps day 15.
            Assert.Equal(New Date(2024, 4, 15), box.Value.Value)
            For Each key In {Keys.D1, Keys.D1}
                onKeyDown.Invoke(picker, {New KeyEventArgs(key)})
            Next
            ' Typing 1 and then 1 enters month 11, so 2024-04-15 becomes 2024-11-15.
            Assert.Equal(New Date(2024, 11, 15), box.Value.Value)
        End Using
    End Sub
End Class
