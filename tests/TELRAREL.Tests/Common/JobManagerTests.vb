Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports Xunit

''' <summary>
''' JobManager.Execute against the loaded database: the schedule row's operation subtype picks the
''' job class that runs.
''' </summary>
Public Class JobManagerTests

    ''' <summary>
    ''' Same per-test setup as the other job tests: the shared data layer is replaced and opened
    ''' before each test, and the test fails with the connection error if it cannot connect.
    ''' </summary>
    Public Sub New()
        Dim service As New AppDBService()
        RENNONOR.DataLayer = service
        Assert.True(service.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"), service.DBConnection.ConnectionError)
    End Sub

    Private Shared Function ScheduledJobID(operationSubTypeID As Integer) As Integer?
        Dim jobs = RENNONOR.DataLayer.DBScheduleJob.Get(False)
        Assert.True(jobs.Success, jobs.ExtendedErrorMessage)
        ' Returns the JOBID of the first schedule row whose OPERATIONSUBTYPEID equals the
        ' argument. First throws if no row matches, so the subtype must be scheduled in the loaded
        ' database. A row whose JOBID is null gives Nothing.
        Return jobs.Data.AsEnumerable.First(Function(r) r.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.DBScheduleJob.Fields.OPERATIONSUBTYPEID) = operationSubTypeID).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.DBScheduleJob.Fields.JOBID)
    End Function

    <Fact>
    Public Sub Subtype52_RunsFileRefDeleteOrphans()
        ' The job is found by its subtype instead of a fixed ID, so the test still holds whatever
        ' JOBID the loaded row carries.
        Dim result = JobManager.Execute(jobID:=ScheduledJobID(52))
        Assert.Equal(Enums.EventStatus.Completed, result.Result)
        ' The pattern takes any count of records, zero included, so it only checks that the job
        ' reported its count.
        Assert.Matches("\d+ orphaned File Ref record\(s\) found", result.Information)
        ' A run that completes also leaves an event log entry, and its ID comes back on the
        ' result.
        Assert.True(result.EventLogID.HasValue)
    End Sub

    <Fact>
    Public Sub UnknownJobID_AbortsWithoutRunningAJob()
        ' No schedule row has the ID -1, so Execute aborts before any job class is picked and says
        ' so in JobErrorMessage.
        Dim result = JobManager.Execute(jobID:=-1)
        Assert.Equal(Enums.EventStatus.AbortedWithCriticalError, result.Result)
        Assert.Contains("could not be found", result.JobErrorMessage)
    End Sub

    <Fact>
    Public Sub ProjectCalcTotals_KeyValueParameters_GiveTheAbsentOnesTheirDefaults()
        ' As the backup jobs' parameters are stored; only @ProjectID is given.
        CCHAxcessFixture.Sql("UPDATE dbschedulejob SET parametertext = '@ProjectID = 0' WHERE jobid = 1644")
        ' The Finally puts parametertext for row 1644 back to NULL, even when an assertion fails,
        ' so the changed parameters do not reach other tests.
        Try
            Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.ExecProcProjectCalcTotalszalvonixTELRAREL)
            Assert.True(result.Result = Enums.EventStatus.Completed, result.ResultText)
            Assert.Contains("@ProjectID = 0", result.Information)
        Finally
            CCHAxcessFixture.Sql("UPDATE dbschedulejob SET parametertext = NULL WHERE jobid = 1644")
        End Try
    End Sub

    <Fact>
    Public Sub SecurityRefresh_AFailingStep_LeavesTheRoleMembershipsInPlace()
        ' "public" is missing from pg_roles and cannot be created, so Processing all Roles fails
        ' after every role membership has been dropped. A first, clean run makes the logins and memberships.
        JobManager.Execute(jobID:=Enums.DBScheduleJob.SecurityRefreshzalvonixTELRAREL)
        ' RETURNING hands back the new role's ID, so the Finally can delete exactly that row.
        Dim roleID = CInt(CCHAxcessFixture.Sql("INSERT INTO dbuserrole (userrolename) VALUES ('public') RETURNING userroleid"))
        Try
            Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.SecurityRefreshzalvonixTELRAREL)
            Assert.Equal(Enums.EventStatus.AbortedWithCriticalError, result.Result)
            Assert.Contains("reserved", result.ResultText)
        Finally
            CCHAxcessFixture.Sql("DELETE FROM dbuserrole WHERE userroleid = @p0", roleID)
        End Try
        ' pg_has_role is true while TELRAREL_admin is still a member of Admin. It is checked after
        ' the Finally, so the membership is proved to outlast the failed run and the cleanup.
        Assert.True(CBool(CCHAxcessFixture.Sql("SELECT pg_has_role('TELRAREL_admin', 'Admin', 'MEMBER')")))
    End Sub

End Class
