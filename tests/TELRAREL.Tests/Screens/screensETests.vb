Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports TELRAREL.Main
Imports Xunit
Imports EventLogList = TELRAREL.Main.Screens.EventLog.List

''' <summary>
''' Data Admin > Audit Trail > Event Log (EventLog.List), opened as the menu opens it: Alt+F filters
''' on today's events, and the grid shows the event a job run has just logged.
''' </summary>
Public Class ScreensETests
    <Fact>
    Public Sub EventLogList_ShowsTodaysLoggedEvent()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
        WFSV.CurrentUser = SignIn.LoadCurrentUser(1)
        ' A job run saves its event log row through usp_System_SaveEventLog.
        Dim jobs = RENNONOR.DataLayer.DBScheduleJob.Get(False)
        Dim logged = JobManager.Execute(jobID:=jobs.Data.AsEnumerable.First(Function(r) r.Field(Of Integer?)("OPERATIONSUBTYPEID") = 52).Field(Of Integer?)("JOBID")).EventLogID
        Assert.True(logged.HasValue)
        Dim previous = App.MainForm
        Using form As New MainForm
            App.MainForm = form
            Try
                Using closer As New Timer With {.Interval = 500}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x IsNot form)?.Close()
                    closer.Start()
                    form.OpenScreen(GetType(EventLogList.Configuration), New EventLogList.SpawnParameters)
                    Dim screen = TryCast(form.ScreenDock.CurrentScreen?.Configuration, EventLogList.Configuration)
                    Assert.NotNull(screen)
                    screen.KeyDown(New KeyEventArgs(Keys.Alt Or Keys.F))
                    Assert.False(screen.IsAbortAndClose, screen.AbortMessage)
                    Dim grid = DirectCast(screen.Fields, EventLogList.Fields).Grid
                    Assert.Contains(grid.Data.AsEnumerable, Function(r) r.Field(Of Integer?)("EVENTLOGID") = logged.Value)
                End Using
            Finally
                App.MainForm = previous
            End Try
        End Using
    End Sub
End Class
