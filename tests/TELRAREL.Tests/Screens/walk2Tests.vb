Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit
Imports TeamHolidayList = TELRAREL.Main.Screens.TeamHoliday.List

''' <summary>
''' Reporting > DIR By Team Member, on the report data of ReportProcedureTests: the summary counts
''' only the projects completed in the screen's date range, as its breakdown does. Data Admin >
''' Public Holidays filtered on a year and a work location lists the holidays saved there.
''' </summary>
Public Class Walk2Tests

    <Fact>
    Public Sub DaysInRoleByTeamMemberSummary_CountsOnlyProjectsCompletedInTheRange()
        ' Of Pat's two projects (12 days preparing of 10 each), only 9701 is completed in January.
        Dim item = ReportProcedureTests.DataLayer().Project_DIRKPIPerformanceByTeamMemberSummaryList.Get(#1/1/2026#, #1/31/2026#, 9701, TeamMemberUID:=9701)
        Assert.True(item.Success, item.ExtendedErrorMessage)
        Dim row = item.MasterData.AsEnumerable.Single()
        Assert.Equal(1, row.Field(Of Integer?)("EXCEEDEDKPIBYSMALLMARGINCOUNT"))
    End Sub

    <Fact>
    Public Sub PublicHolidayList_FilteredOnYearAndLocation_ShowsSavedHoliday()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        Dim saved = RENNONOR.DataLayer.TeamHoliday.Save(#7/4/2027#, "Test Holiday " & Date.Now.Ticks, 1, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenMenuOption("TeamHoliday_List")
                    Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, TeamHolidayList.Configuration)
                    Assert.NotNull(screen)
                    Dim fields = DirectCast(screen.Fields, TeamHolidayList.Fields)
                    fields.HolidayYearFilterComboBox.SelectedValue = 2027
                    fields.LocationIDFilterComboBox.SelectedValue = 1
                    Assert.Equal(2027, CInt(fields.HolidayYearFilterComboBox.SelectedValue))
                    screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.F))
                    Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                    Assert.Contains(fields.Grid.Data.AsEnumerable, Function(r) r.Field(Of Integer?)("TEAMHOLIDAYID") = CInt(saved.ReturnValue))
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub

End Class
