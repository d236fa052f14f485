Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit

''' <summary>
''' A menu option named Entity_Mode opens TELRAREL.Main.Screens.Entity.Mode.Configuration.
''' </summary>
Public Class MenuOptionTests
    <Fact>
    Public Sub GetScreenConfigurationType_SplitsAtTheLastUnderscore()
        ' The name is split at its last underscore, giving "Login_TwoFactor" and "Editor", which
        ' resolve to Screens.Login_TwoFactor.Editor.Configuration.
        Assert.Same(GetType(Screens.Login_TwoFactor.Editor.Configuration), MainForm.GetScreenConfigurationType("Login_TwoFactor_Editor"))
    End Sub

    <Theory>
    <InlineData("RefreshCache")>
    <InlineData("Login_TwoFactor_")>
    Public Sub GetScreenConfigurationType_IsNothingWithoutAScreen(optionName As String)
        ' "RefreshCache" has no underscore, and "Login_TwoFactor_" has nothing after its last one,
        ' so neither names a screen.
        Assert.Null(MainForm.GetScreenConfigurationType(optionName))
    End Sub

    <Fact>
    Public Sub OpenMenuOption_ShowsAListAsATabWithTheDatabaseRows()
        ' The data layer is opened only once per run, and the assert expects OpenDataLayer to
        ' return Nothing.
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        ' The previous main form is restored in Finally, so tests that run later keep their own.
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                ' A failure shows a message box: close it, so that the test fails rather than waits.
                Using closer As New Timer With {.Interval = 500}
                    ' Closes the newest open form other than the main form, such as a failure
                    ' message box.
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f IsNot form)?.Close()
                    closer.Start()
                    ' "USState_List" resolves to Screens.USState.List.Configuration and opens as a
                    ' tab in the screen dock.
                    form.OpenMenuOption("USState_List")
                End Using
                Dim screen = form.ScreenDock.CurrentScreen?.Configuration
                Assert.IsType(Of Screens.USState.List.Configuration)(screen)
                ' The seed holds the 50 states, DC and the territories.
                Assert.InRange(DirectCast(screen.Fields, Screens.USState.List.Fields).Grid.Data.Rows.Count, 51, 100)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub F5_WhileAScreenHoldsUnsavedEdits_KeepsThem()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            form.Show()
            Try
                form.OpenScreen(GetType(Screens.ProjectType.Details.Configuration), New Screens.ProjectType.Details.SpawnParameters With {.ProjectTypeID = 1}, False)
                Dim f = DirectCast(form.ScreenDock.CurrentScreen.Configuration.Fields, Screens.ProjectType.Details.Fields)
                Dim name = f.ProjectTypeNameTextBox.Value
                f.ProjectTypeNameTextBox.Value = name & " (unsaved)"
                ' The edit to the name puts the form into its modal state.
                Assert.True(form.IsModal)
                ' F5 (Refresh Cache) is held with the menus, as their Refresh Cache is, until Save or Cancel.
                GetType(MainForm).GetMethod("ProcessCmdKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {New Message, Keys.F5})
                ' After the F5 key has been sent through ProcessCmdKey, the unsaved text is still
                ' there and the form is still modal.
                Assert.Equal(name & " (unsaved)", f.ProjectTypeNameTextBox.Value)
                Assert.True(form.IsModal)
            Finally
                ' The screen is closed even if an assert fails, so the unsaved edit does not
                ' linger.
                form.CloseScreen(form.ScreenDock.CurrentScreen?.Configuration)
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
