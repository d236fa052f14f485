Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' Report figures computed by the database from data the test writes (office 9701 and its own
''' service line, team roles, workflow statuses and actions, clients, projects moved through dated
''' workflow actions, timesheets and ratings), read through the silos as the Reporting screens read
''' them: days in house, a Days In Role summary count, efficiency hours and a quality average.
''' </summary>
Public Class ReportProcedureTests

    ' Project 9701: awaiting info 5 Jan, preparing (Pat, in house) 10 Jan, reviewing (Rae) 22 Jan,
    ' filed 25 Jan: 15 days in house of 20, Pat 12 days preparing of 10, Rae 3 days reviewing of 5.
    ' Project 9702: preparing (Pat) 1 Feb, reviewing 13 Feb, filed 14 Feb: Pat 12 days of 10.
    Private Const Scenario As String = "
DELETE FROM projectquality WHERE projectid IN (9701, 9702);
DELETE FROM projectefficiency WHERE projectid IN (9701, 9702);
DELETE FROM timesheet WHERE projectid IN (9701, 9702);
DELETE FROM projectaction WHERE projectid IN (9701, 9702);
DELETE FROM project WHERE projectid IN (9701, 9702);
DELETE FROM client WHERE clientid = 9701;
DELETE FROM dbuser WHERE dbuserid IN (9701, 9702);
DELETE FROM jobtitle WHERE jobtitleid = 9701;
DELETE FROM jobtitlegroup WHERE jobtitlegroupid = 9701;
DELETE FROM projecttypeefficiency WHERE projecttypeid = 9701;
DELETE FROM projecttype WHERE projecttypeid = 9701;
DELETE FROM projectcomplexity WHERE projectcomplexityid = 9701;
DELETE FROM office WHERE officeid = 9701;
DELETE FROM servicelinerole WHERE servicelineid = 9701;
DELETE FROM serviceline WHERE servicelineid = 9701;
DELETE FROM workflowaction WHERE workflowactionid BETWEEN 9701 AND 9704;
DELETE FROM workflowstatus WHERE workflowstatusid BETWEEN 9701 AND 9704;
DELETE FROM teamrole WHERE teamroleid IN (9701, 9702);
DELETE FROM qualityrating WHERE qualityratingid IN (9701, 9702);
INSERT INTO teamrole (teamroleid, teamrolename, hasrolekpi, hasqualityrating) VALUES (9701, 'Test Preparer', true, true), (9702, 'Test Reviewer', true, false);
INSERT INTO workflowstatus (workflowstatusid, workflowstatusname, isinhouse, iscomplete, isworkable) VALUES
    (9701, 'Test Awaiting', false, false, false), (9702, 'Test Preparing', true, false, true), (9703, 'Test Reviewing', true, false, true), (9704, 'Test Filed', false, true, false);
INSERT INTO workflowaction (workflowactionid, workflowactionname, assigntoworkflowstatusid, assigntoteamroleid) VALUES
    (9701, 'Test Request', 9701, NULL), (9702, 'Test Prepare', 9702, 9701), (9703, 'Test Review', 9703, 9702), (9704, 'Test File', 9704, NULL);
INSERT INTO serviceline (servicelineid, servicelinename, inhousekpidays) VALUES (9701, 'Test Line', 20);
INSERT INTO servicelinerole (servicelineid, teamroleid, rolekpidays) VALUES (9701, 9701, 10), (9701, 9702, 5);
INSERT INTO office (officeid, officename, servicelineid) VALUES (9701, 'Test Office', 9701);
INSERT INTO projectcomplexity (projectcomplexityid, projectcomplexityname) VALUES (9701, 'Test Simple');
INSERT INTO projecttype (projecttypeid, projecttypename) VALUES (9701, 'Test 1040');
INSERT INTO projecttypeefficiency (projecttypeid, projectcomplexityid, teamroleid, efficiencyhours) VALUES (9701, 9701, 9701, 4.5);
INSERT INTO jobtitlegroup (jobtitlegroupid, jobtitlegroupname) VALUES (9701, 'Test Seniors');
INSERT INTO jobtitle (jobtitleid, jobtitlename, jobtitlegroupid) VALUES (9701, 'Test Senior', 9701);
INSERT INTO dbuser (dbuserid, username, displayname, isactive, jobtitleid, emailaddress) VALUES (9701, 'test.pat', 'Pat Preparer', true, 9701, 'pat@127.0.0.1'), (9702, 'test.rae', 'Rae Reviewer', true, 9701, 'rae@127.0.0.1');
INSERT INTO client (clientid, firstname, lastname, officeid) VALUES (9701, 'Ann', 'Report', 9701);
INSERT INTO project (projectid, clientid, projecttypeid, projectcomplexityid, officeid, taxyearfrom, taxyearto, addeddatetime) VALUES
    (9701, 9701, 9701, 9701, 9701, 2025, 2025, '2026-01-01'), (9702, 9701, 9701, 9701, 9701, 2024, 2024, '2026-01-01');
INSERT INTO projectaction (projectid, workflowactionid, assigntouid, isoverrideaddedby, overrideaddeddatetime) VALUES
    (9701, 9701, NULL, true, '2026-01-05'), (9701, 9702, 9701, true, '2026-01-10'), (9701, 9703, 9702, true, '2026-01-22'), (9701, 9704, NULL, true, '2026-01-25'),
    (9702, 9702, 9701, true, '2026-02-01'), (9702, 9703, 9702, true, '2026-02-13'), (9702, 9704, NULL, true, '2026-02-14');
INSERT INTO timesheet (projectid, teammemberuid, timesheetdate, timesheethours) VALUES (9701, 9701, '2026-01-12', 3), (9701, 9701, '2026-01-13', 2.5);
INSERT INTO qualityrating (qualityratingid, rating) VALUES (9701, '3'), (9702, '4');"

    ''' <summary>
    ''' Shared by every test in the class, so the scenario script runs at most once per test run. It
    ''' is set only after the script succeeds, so a failed script is tried again on the next call.
    ''' </summary>
    Private Shared _ready As Boolean

    ''' <summary>
    ''' Every test here calls this first. It seeds the 9701/9702 rows by running Scenario over a
    ''' direct SqlConnection, then returns the shared RENNONOR.DataLayer, opening it if it is not
    ''' yet open.
    ''' </summary>
    Friend Shared Function DataLayer() As AppDBService
        If Not _ready Then
            ' Scenario deletes child rows before their parents and inserts parents before
            ' children. Running it against rows left by an earlier run therefore rebuilds the same
            ' starting state rather than failing on duplicate keys.
            Using conn As New SqlConnection(SqlClientTests.ConnectionString)
                conn.Open()
                Using cmd As New SqlCommand(Scenario, conn)
                    ' The whole script goes to the server as one batch in a single command.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            _ready = True
        End If
        ' RENNONOR.DataLayer is one shared instance. Whichever caller finds it Nothing opens it,
        ' and later callers reuse that connection.
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            ' Asserting the OpenConn result makes a failed connection fail here, not later inside
            ' a silo call.
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub DaysInHouse_FromTheFirstInHouseActionToCompletion()
        ' The list can hold both scenario projects, so Single picks project 9701 by key.
        Dim item = DataLayer().Project_DIHKPIPerformanceList.Get(OfficeID:=9701)
        Assert.True(item.Success, item.ExtendedErrorMessage)
        Dim row = item.MasterData.AsEnumerable.Single(Function(r) r.Field(Of Integer?)("PROJECTID") = 9701)
        ' The awaiting status has isinhouse false, so the count starts at the prepare action, not
        ' the earlier request action. It runs to the file action 15 days later.
        Assert.Equal(15D, row.Field(Of Decimal?)("INHOUSEDAYS"))
        Assert.Equal(20, row.Field(Of Integer?)("INHOUSEKPIDAYS"))
        ' 15 days against the service line's 20 gives WithinKPIByLargeMargin. The database decides
        ' the margin bands; this case only pins one point on them.
        Assert.Equal(Constants.Enums.KPIReportStatus.WithinKPIByLargeMargin, CType(row.Field(Of Integer?)("INHOUSEKPIREPORTSTATUSID"), Constants.Enums.KPIReportStatus))
        Assert.Equal("Test Office", row.Field(Of String)("OFFICENAME"))
        ' Project Details reads the same days, from the same override dates, as the report.
        Dim details = DataLayer().Project.Get(9701)
        Assert.True(details.Success, details.ExtendedErrorMessage)
        ' GetSingleValue reads the field from the one row returned for project 9701.
        Assert.Equal(15D, details.GetSingleValue(Of Decimal?)(Silos.Project.Fields.INHOUSEDAYS))
    End Sub

    <Fact>
    Public Sub DaysInRoleSummary_CountsTheProjectsOfEachRoleAndStatus()
        ' The date window covers every action of both projects. TeamRoleID 9701 is the preparer
        ' role, whose servicelinerole KPI is 10 days.
        Dim item = DataLayer().Project_DIRKPIPerformanceSummaryList.Get(#1/1/2026#, #2/28/2026#, OfficeID:=9701, TeamRoleID:=9701)
        Assert.True(item.Success, item.ExtendedErrorMessage)
        ' One row is expected because both projects fall into the same status group: each spent 12
        ' preparing days against a KPI of 10.
        Dim row = item.MasterData.AsEnumerable.Single()
        ' 12 days against 10 is a 2-day overrun, which the database places as
        ' ExceededKPIBySmallMargin.
        Assert.Equal(CInt(Constants.Enums.KPIReportStatus.ExceededKPIBySmallMargin), row.Field(Of Integer?)("ROLEKPIREPORTSTATUSID"))
        Assert.Equal(2, row.Field(Of Integer?)("PROJECTCOUNT"))
        ' 2 of the 2 counted projects gives a percent of 1. A null percent fails the assertion.
        Assert.True(row.Field(Of Decimal?)("PROJECTPERCENT") = 1D)
    End Sub

    <Fact>
    Public Sub EfficiencyRefresh_CreditsTheStandardHoursOrTheOverride()
        ' The refresh builds efficiency rows from projecttypeefficiency for type 9701, complexity
        ' 9701 and role 9701 (4.5 hours). It credits them to the user the prepare action assigned.
        ' Only that role has a standard entry, hence one row.
        Assert.True(DataLayer().ProjectEfficiency_Refresh.Execute(ProjectID:=9701).Success)
        Dim list = DataLayer().ProjectEfficiency_List.Get(ProjectID:=9701)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Dim row = list.MasterData.AsEnumerable.Single()
        Assert.Equal(9701, row.Field(Of Integer?)("TEAMMEMBERUID"))
        Assert.Equal(4.5D, row.Field(Of Decimal?)("EFFICIENCYHOURS"))
        ' The completed hours equal the standard 4.5 because project 9701 has reached its filed
        ' status.
        Assert.Equal(4.5D, row.Field(Of Decimal?)("COMPLETEDEFFICIENCYHOURS"))

        ' Overrides the row's hours with 6 and a reason text, keyed by the PROJECTEFFICIENCYID
        ' just listed.
        Dim saved = DataLayer().ProjectEfficiency.Save(6D, row.Field(Of Integer?)("PROJECTEFFICIENCYID"), "Extra schedules")
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim byProject = DataLayer().ProjectEfficiency_ByProjectList.Get(ProjectID:=9701)
        Dim total = byProject.MasterData.AsEnumerable.Single()
        Assert.Equal(6D, total.Field(Of Decimal?)("TOTALEFFICIENCYHOURS"))
        ' The total uses the 6-hour override in place of the standard 4.5. The timesheet total is
        ' 3 + 2.5 = 5.5.
        Assert.Equal(5.5D, total.Field(Of Decimal?)("TOTALTIMESHEETHOURS"))
    End Sub

    <Fact>
    Public Sub QualityAverage_OfTheRatingsOfATeamMembersAssessments()
        ' Only team role 9701 has hasqualityrating true, so the refresh leaves a single assessment
        ' row to rate.
        Assert.True(DataLayer().ProjectQuality_Refresh.Execute(ProjectID:=9701).Success)
        Dim todo = DataLayer().ProjectQuality_List.Get(9701)
        Dim id = todo.MasterData.AsEnumerable.Single().Field(Of Integer?)("PROJECTQUALITYID")
        ' The last argument, 9702, is the scenario's quality rating whose rating is '4', matching
        ' the 4.00 work average checked below.
        Dim saved = DataLayer().ProjectQuality.Save("Tidy work", 9701, 9701, id, 9702)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Dim item = DataLayer().ProjectQuality_ByTeamMemberList.Get(TeamMemberUID:=9701, DateFrom:=#1/1/2026#, DateTo:=#2/28/2026#)
        Assert.True(item.Success, item.ExtendedErrorMessage)
        Dim row = item.MasterData.AsEnumerable.Single()
        ' The averages come back as text to two decimals. A change in the database's rounding or
        ' formatting fails these checks even when the number is unchanged.
        Assert.Equal("3.33", row.Field(Of String)("AVERAGEQUALITYRATING"))
        Assert.Equal("4.00", row.Field(Of String)("AVERAGEWORKQUALITYRATING"))
        Assert.Equal(1, row.Field(Of Integer?)("TOTALRATINGCOUNT"))
    End Sub

    <Fact>
    Public Sub WorkflowActionRefreshJob_StoresEachProjectsStateFromItsActions()
        ' Called only for its side effects: seeding the scenario and opening RENNONOR.DataLayer
        ' before the job runs. Its return value is unused.
        DataLayer()
        Dim result = TELRAREL.Common.Jobs.JobManager.Execute(jobDefID:=Constants.Enums.DBScheduleJobDef.ExecProcWorkflowActionRefresh)
        ' The job's error message is the failure text, so a failed job shows why.
        Assert.True(Constants.Enums.EventStatus.Completed = result.Result, result.JobErrorMessage)
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            ' Reads the project table directly to check what the job stored. Expected: status 9704
            ' (the filed status, whose iscomplete is true), the file action's override date as the
            ' completed date, and iscomplete set.
            Using cmd As New SqlCommand("SELECT assignedtoworkflowstatusid, completeddate, iscomplete FROM project WHERE projectid = 9701", conn)
                Using reader = cmd.ExecuteReader()
                    Assert.True(reader.Read())
                    Assert.Equal(9704, reader.GetInt32(0))
                    Assert.Equal(#1/25/2026#, reader.GetDateTime(1))
                    Assert.True(reader.GetBoolean(2))
                End Using
            End Using
        End Using
    End Sub
End Class
