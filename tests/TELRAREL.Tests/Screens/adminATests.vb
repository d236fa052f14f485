Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports TaxAuthorityList = TELRAREL.Main.Screens.TaxAuthority.List

''' <summary>
''' Data Admin > Tax Authorities (TaxAuthority.List), opened as the menu opens it: Alt+F filters on
''' active authorities, and the grid shows one just saved.
''' </summary>
Public Class AdminATests
    <Fact>
    Public Sub TaxAuthorityList_ShowsSavedAuthority()
        ' Opens the shared data layer only on first use, then loads user 1 as the current user.
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        ' The name carries Date.Now.Ticks, so each run saves an authority with its own name.
        Dim saved = RENNONOR.DataLayer.TaxAuthority.Save(True, Nothing, "Test Authority " & Date.Now.Ticks)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                ' Every 500 ms the timer closes the newest open form other than the main form, so
                ' no window the menu option or filter raises is left waiting.
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenMenuOption("TaxAuthority_List")
                    Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, TaxAuthorityList.Configuration)
                    Assert.NotNull(screen)
                    ' Alt+F goes through the screen's KeyDown as the shortcut does. AbortMessage
                    ' becomes the failure text if the screen aborted.
                    screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.F))
                    Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                    Dim grid = DirectCast(screen.Fields, TaxAuthorityList.Fields).Grid
                    ' The new authority's ID must be among the filtered rows.
                    Assert.Contains(grid.Data.AsEnumerable, Function(r) r.Field(Of Integer?)("TAXAUTHORITYID") = CInt(saved.ReturnValue))
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
