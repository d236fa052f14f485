Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports MyPerformance = TELRAREL.Main.Screens.TeamMemberPerformance.Details

''' <summary>
''' Reporting > My Reports > My Performance (TeamMemberPerformance.Details), opened as the program
''' opens it, shows its filters for the signed-in user and its seven grids.
''' </summary>
Public Class ScreensDTests
    <Fact>
    Public Sub MyPerformance_OpensWithTheUsersFiltersAndItsGrids()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                ' A failure shows a message box: close it, so that the test fails rather than waits.
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenScreen(GetType(MyPerformance.Configuration), New MyPerformance.SpawnParameters)
                End Using
                Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, MyPerformance.Configuration)
                Assert.NotNull(screen)
                Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                Dim f = DirectCast(screen.Fields, MyPerformance.Fields)
                ' The team member filter defaults to the signed-in user, the dates to this year.
                Assert.Equal(1, CInt(f.TeamMemberUIDFilterComboBox.SelectedValue))
                Assert.Equal(New Date(RENNONOR.SysDate.Value.Year, 1, 1), CDate(f.DateFromFilterDatePicker.Value))
                Dim grids = {f.TimesheetKPI_SummaryGrid, f.ProjectEfficiency_ByTeamMemberGrid, f.ProjectEfficiencyGrid, f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid,
                             f.ProjectQuality_ByTeamMemberGrid, f.ProjectQuality_ByTeamMemberRoleGrid, f.ProjectQuality_ReportGrid}
                Assert.All(grids, Sub(g) Assert.NotNull(g.FindForm()))
                ' The default tab's grids were filled from their lists.
                Assert.NotNull(f.TimesheetKPI_SummaryGrid.Data)
                Assert.NotNull(f.ProjectEfficiency_ByTeamMemberGrid.Data)
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
