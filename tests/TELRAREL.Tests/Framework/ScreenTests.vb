Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Xunit

Namespace Framework
    ''' <summary>
    ''' Each test gets a new instance of this class, so the constructor resets the shared state that
    ''' TestScreen keeps between runs.
    ''' </summary>
    Public Class ScreenTests
        Private Class TestMainForm : Inherits MainFormBase
        End Class

        ''' <summary>A screen with the standard filter and content columns; Steps records the calls.</summary>
        Private Class TestScreen : Inherits Configuration
            ''' <summary>
            ''' Names the step at which TestScreen aborts. It is Shared because OpenDialog and
            ''' OpenScreen create the screen from its type, so a test can only set it beforehand.
            ''' </summary>
            Public Shared Abort As String
            ''' <summary>
            ''' The calls in the order they ran, so a test can compare the sequence exactly.
            ''' </summary>
            Public Shared Steps As New List(Of String)
            Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
                ClearAbortAndClose()
                Steps.Add("Initialise")
                DialogWidth = 300 : DialogHeight = 200
                ' "Initialise" aborts with an exception (IsNotValidation True).
                ' AbortedDialogIsNotShown then expects OpenDialog to return Cancel without
                ' reaching PostShowScreen.
                If Abort = "Initialise" Then SetAbortAndClose(New InvalidOperationException("load failed"), methodName:="Initialise")
                If Abort = "Denied" Then AccessDenied("User has Access Denied permission for Test Security Group", "denied")
                ' Whatever is stored here comes back as result.Fields, which
                ' OpenDialogRunsTheScreenCycle compares with "fields".
                _fields = "fields"
            End Sub
            Public Overrides Function GetScreenView() As LayoutPanel
                Dim section As New ViewSection
                ' The expanded filter column starts at 215 and the collapsed one at 0.
                ' CollapseFilterPanel swaps these widths, and ExpandFilterPanel must restore
                ' exactly 215.
                section.AddViewColumn(New ViewColumn With {.Id = View.EXPANDED_FILTER_PANEL, .WidthSizeType = SizeType.Absolute, .Width = 215})
                section.AddViewColumn(New ViewColumn With {.Id = View.COLLAPSED_FILTER_PANEL, .WidthSizeType = SizeType.Absolute, .Width = 0})
                section.AddViewColumn(New ViewColumn With {.Id = View.CONTENT_PANEL})
                Return New LayoutPanel(New List(Of ViewSection) From {section}) With {.Id = View.SCREEN_PANEL}
            End Function
            Public Overrides Sub ShowScreen()
                Steps.Add("ShowScreen")
                ' Aborting here goes through ValidateAndClose, which sets IsAbortAndClose but
                ' leaves IsNotValidation False. The dialog still ends with Cancel and skips
                ' PostShowScreen.
                If Abort = "ShowScreen" Then ValidateAndClose()
            End Sub
            Public Overrides Sub PostShowScreen()
                Steps.Add("PostShowScreen")
                ' Setting DialogResult on a modal form closes it, so OpenDialog returns OK without
                ' any user input. The check lets the same screen run when no dialog form is
                ' present.
                If DialogForm IsNot Nothing Then DialogForm.DialogResult = DialogResult.OK
            End Sub
            Public Overrides Sub ScreenClosed()
                Steps.Add("ScreenClosed")
            End Sub
        End Class

        Public Sub New()
            TestScreen.Abort = Nothing
            TestScreen.Steps.Clear()
            ' App.MainForm is set only once and then shared by every later test.
            If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
        End Sub

        <Fact>
        Public Sub AbortAndCloseFlags()
            Dim cfg As New TestScreen
            ' The third argument comes back as AbortParameterText. Passing an exception makes
            ' IsNotValidation True.
            cfg.SetAbortAndClose(New Exception("x"), "message", "@ID=1", "user message")
            Assert.True(cfg.IsAbortAndClose)
            Assert.True(cfg.IsNotValidation)
            Assert.Equal("@ID=1", cfg.AbortParameterText)

            cfg.ClearAbortAndClose()
            Assert.False(cfg.IsAbortAndClose)
            ' After ClearAbortAndClose, a validation close raises the abort flag again but reports
            ' it as validation.
            cfg.ValidateAndClose()
            Assert.True(cfg.IsAbortAndClose)
            Assert.False(cfg.IsNotValidation)
        End Sub

        <Fact>
        Public Sub OpenDialogRunsTheScreenCycle()
            Dim result = App.MainForm.OpenDialog(GetType(TestScreen), Nothing)
            Assert.Equal(DialogResult.OK, result.Result)
            Assert.Equal("fields", result.Fields)
            ' The full cycle for a dialog that is not aborted: initialise, show, post-show, then
            ' closed.
            Assert.Equal({"Initialise", "ShowScreen", "PostShowScreen", "ScreenClosed"}, TestScreen.Steps)
        End Sub

        <Theory>
        <InlineData("Initialise")>
        <InlineData("ShowScreen")>
        Public Sub AbortedDialogIsNotShown(abortIn As String)
            TestScreen.Abort = abortIn
            Dim result = App.MainForm.OpenDialog(GetType(TestScreen), Nothing)
            Assert.Equal(DialogResult.Cancel, result.Result)
            Assert.DoesNotContain("PostShowScreen", TestScreen.Steps)
        End Sub

        <Fact>
        Public Sub DockedScreenCollapsesAndExpandsItsFilterPanel()
            Dim main = App.MainForm
            ' The second call with allowMultipleInstances False must not add another screen, so
            ' the dock still holds a single one.
            main.OpenScreen(GetType(TestScreen), Nothing, allowMultipleInstances:=False)
            main.OpenScreen(GetType(TestScreen), Nothing, allowMultipleInstances:=False)
            Assert.Single(main.ScreenDock.Screens)
            Dim cfg = main.ScreenDock.CurrentScreen.Configuration

            main.CollapseFilterPanel(isContentShowing:=True)
            Assert.Equal(0, main.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width)
            Assert.True(main.ScreenDock.GetColumnByLayoutPanel(View.COLLAPSED_FILTER_PANEL).Width > 0)
            main.ExpandFilterPanel(isContentShowing:=True)
            Assert.Equal(215, main.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width)

            ' Closing the docked screen empties the dock and runs its ScreenClosed.
            main.CloseScreen(cfg)
            Assert.Empty(main.ScreenDock.Screens)
            Assert.Contains("ScreenClosed", TestScreen.Steps)
        End Sub
    End Class
End Namespace
