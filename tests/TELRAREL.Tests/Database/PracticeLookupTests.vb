Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The practice screens' lookups and the procedures behind what they save and list, through the
''' silos as the screens call them, against the loaded database: the month and time zone lookups,
''' a timesheet read back for editing, the leave's public holidays and the timesheet compliance
''' days, a project rollover, complexity thresholds, the Users list's drop-down and the Projects
''' At Risk reason.
''' </summary>
Public Class PracticeLookupTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    Private Shared Function Unique(prefix As String) As String
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A client of the seeded office (1) whose tax contact is the seeded user (2), with a
    ''' Standard (2) project of the seeded type 1040 (1) for the given tax year.</summary>
    Private Shared Function AddProject(taxYear As Integer, ByRef clientID As Integer) As Integer
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, Unique("C"), Nothing, "Lookup", True, Unique("Client"), Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        clientID = CInt(client.ReturnValue)
        Dim project = DataLayer().Project.Save(Nothing, 1, 1, Nothing, 2, Nothing, "Return " & taxYear, 1, taxYear, taxYear, Nothing, clientID, False, Nothing, Nothing)
        Assert.True(project.Success, project.ExtendedErrorMessage)
        Return CInt(project.ReturnValue)
    End Function

    <Fact>
    Public Sub Lookups_MonthsAndTimeZones_FillTheRequiredCombos()
        ' Project Type Details' and Extension Types' due month, Work Locations' time zone.
        Dim months = DataLayer().MonthOfYear.Get(Nothing)
        Assert.True(months.Success, months.ExtendedErrorMessage)
        Assert.Equal(12, months.Data.Rows.Count)
        Assert.Equal("April", (From r In months.Data.AsEnumerable() Where r.Field(Of Integer)(Silos.MonthOfYear.Fields.MONTHOFYEARID) = 4
                               Select r.Field(Of String)(Silos.MonthOfYear.Fields.MONTHNAME)).Single())
        Assert.NotEmpty(DataLayer().TimeZone.Get().Data.Rows)
    End Sub

    <Fact>
    Public Sub Timesheet_ReadForEditing_KeepsItsProjectsClient()
        Dim clientID As Integer
        Dim projectID As Integer = AddProject(2025, clientID)
        Dim saved = DataLayer().Timesheet.Save(Nothing, projectID, 2, New Date(2026, 3, 2), 5D, Nothing, 1, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' The editor takes the client (and so its project list) and the type's flag from the entry.
        Dim read = DataLayer().Timesheet.Get(CInt(saved.ReturnValue))
        Assert.Equal(clientID, read.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.CLIENTID))
        Assert.True(read.GetSingleValue(Of Boolean)(Silos.Timesheet.Fields.ISPROJECT))
        Assert.Equal(projectID, read.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.PROJECTID))
    End Sub

    <Fact>
    Public Sub TeamLeave_HolidaysOnWorkingDays_CountAndAreNoComplianceDays()
        ' Week of Mon 3 Mar 2031 at the plain user's location (1, Mon to Fri): a holiday on Wed 5th
        ' and one on Sat 8th, approved annual leave on Thu 6th.
        Dim holidayIDs As New List(Of Integer)
        Dim leaveID As Integer? = Nothing
        Try
            For Each day In {New Date(2031, 3, 5), New Date(2031, 3, 8)}
                Dim h = DataLayer().TeamHoliday.Save(day, Unique("Holiday"), 1, Nothing)
                Assert.True(h.Success, h.ExtendedErrorMessage)
                holidayIDs.Add(CInt(h.ReturnValue))
            Next
            Dim leave = DataLayer().TeamLeave.Save(New Date(2031, 3, 6), 1, New Date(2031, 1, 1), Nothing, 2, New Date(2031, 3, 6), 2031, Nothing, Nothing)
            Assert.True(leave.Success, leave.ExtendedErrorMessage)
            leaveID = CInt(leave.ReturnValue)
            Assert.True(DataLayer().TeamLeave_Approve.Execute(leaveID).Success)

            ' The leave's year (as Team Leave approval reads it): one public holiday on a working day.
            Dim allowance = DataLayer().TeamLeaveAllowance.Get(, leaveID)
            Assert.Equal(1, allowance.GetSingleValue(Of Integer?)(Silos.TeamLeaveAllowance.Fields.TEAMHOLIDAYALLOWANCE))

            ' Timesheet Compliance: Mon, Tue and Fri are the days required.
            Dim kpi = DataLayer().TimesheetKPI_List.Get(New Date(2031, 3, 3), New Date(2031, 3, 9), False, Nothing, Nothing, Nothing, 2)
            Assert.True(kpi.Success, kpi.ExtendedErrorMessage)
            Assert.Equal({3, 4, 7}, From r In kpi.Data.AsEnumerable() Select r.Field(Of Date)(Silos.TimesheetKPI_List.Fields.TIMESHEETDATE).Day)
        Finally
            If leaveID.HasValue Then DataLayer().TeamLeave.Delete(leaveID)
            For Each id In holidayIDs
                DataLayer().TeamHoliday.Delete(id)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ProjectRollover_NewYearsProject_IsAddedAsAProjectIs()
        Dim clientID As Integer
        AddProject(2025, clientID)
        Assert.True(DataLayer().Project_Copy.Execute(clientID, 2025, 2026).Success)

        Dim newID As Integer
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            newID = Convert.ToInt32(New SqlCommand($"SELECT projectid FROM project WHERE clientid = {clientID} AND taxyearfrom = 2026", conn).ExecuteScalar())
        End Using
        Dim read = DataLayer().Project.Get(newID)
        Assert.Equal("Return 2026", read.GetSingleValue(Of String)(Silos.Project.Fields.PROJECTNAME))
        Assert.Equal("Not Started", read.GetSingleValue(Of String)(Silos.Project.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME))
        Assert.Equal(2, read.GetSingleValue(Of Integer?)(Silos.Project.Fields.ASSIGNEDTOUID))
        Assert.Equal(1, read.GetSingleValue(Of Integer?)(Silos.Project.Fields.ASSIGNEDTOTEAMROLEID))
        Assert.Equal(New Date(2027, 4, 15), read.GetSingleValue(Of Date?)(Silos.Project.Fields.COMPOSITEDUEDATE).Value)
    End Sub

    <Fact>
    Public Sub ProjectRollover_NoClient_CopiesEveryClientsProjects_AClientOnlyItsOwn()
        Dim clientA, clientB As Integer
        AddProject(2019, clientA)
        AddProject(2019, clientB)
        Dim copied = Function(clientID As Integer)
                         Using conn As New SqlConnection(SqlClientTests.ConnectionString)
                             conn.Open()
                             Return Convert.ToInt32(New SqlCommand($"SELECT count(*) FROM project WHERE clientid = {clientID} AND taxyearfrom = 2020 AND projectname = 'Return 2020'", conn).ExecuteScalar())
                         End Using
                     End Function
        Assert.True(DataLayer().Project_Copy.Execute(clientA, 2019, 2020).Success)
        Assert.Equal(1, copied(clientA))
        Assert.Equal(0, copied(clientB))
        ' The screen hands on an empty client as Nothing.
        Assert.True(DataLayer().Project_Copy.Execute(Nothing, 2019, 2020).Success)
        Assert.Equal(1, copied(clientA))
        Assert.Equal(1, copied(clientB))
    End Sub

    <Fact>
    Public Sub ComplexityThresholds_ReadBack_AsTheIntegersGridSaveTakes()
        Dim saved = DataLayer().ProjectComplexityValue.Save(9, 3, 3, 2, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim rows = DataLayer().ProjectComplexityValue.[Get](ProjectComplexityTypeID:=2).Data.AsEnumerable()
        Dim row = rows.Single(Function(r) r.Field(Of Integer?)(Silos.ProjectComplexityValue.Fields.PROJECTCOMPLEXITYVALUEID) = CInt(saved.ReturnValue))
        ' Grid_Save reads each changed row's values so.
        Assert.Equal(9, row.Field(Of Integer?)(Silos.ProjectComplexityValue.Fields.MAXVALUE))
        Assert.Equal(3, row.Field(Of Integer?)(Silos.ProjectComplexityValue.Fields.MINVALUE))
    End Sub

    <Fact>
    Public Sub UsersList_ActiveUser_HasTheViewRelatedDropDown()
        Dim users = DataLayer().DBUser_List.Get(Nothing, Nothing, True, Nothing, Nothing, True)
        Assert.True(users.Success, users.ExtendedErrorMessage)
        Dim plain = users.Data.AsEnumerable().Single(Function(r) r.Field(Of Integer)(Silos.DBUser_List.Fields.DBUSERID) = 2)
        Assert.True(plain.Field(Of Boolean)(Silos.DBUser_List.Fields.HASDROPDOWN))
    End Sub

    <Fact>
    Public Sub ProjectsAtRisk_RoleKPIExceededWhileInHouseAtRisk_GivesTheRoleReason()
        ' Sent to the Frontloader 26 days ago: 26 of 30 days in house (at risk), 26 of 5 in the role.
        Dim clientID As Integer
        Dim projectID As Integer = AddProject(2025, clientID)
        Dim action = DataLayer().ProjectAction.Save(Nothing, projectID, 1, 2, True, 1, Date.Now.AddDays(-26))
        Assert.True(action.Success, action.ExtendedErrorMessage)

        Dim list = DataLayer().Project_AtRiskList.Get(Nothing, clientID, Nothing, Nothing)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Assert.Equal("Team role KPI exceeded", list.GetSingleValue(Of String)(Silos.Project_AtRiskList.Fields.ATRISKTEXT))
    End Sub

End Class
