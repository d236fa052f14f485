Imports System.IO
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.FileImportHelper
Imports TELRAREL.Common.Helpers.FileImportHelper.Model
Imports Xunit

''' <summary>
''' The practice jobs through the silos the screens call, against the loaded database
''' (002_TELRARELCommon/sql/load.sh, seeded users, office and workflows): a project moved along its
''' workflow, the client search, the daily exchange-rate import; and the seed of every lookup table
''' that stands for an enum of Constants/Enums.vb.
''' </summary>
Public Class PracticeProcedureTests

    ''' <summary>
    ''' Opens the shared RENNONOR.DataLayer on first use and returns that same instance afterwards,
    ''' so every test in the run shares one connection setup.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' Builds the prefix, a space, then the first 8 of the 32 hex digits of a new GUID, e.g. "IRS
    ''' 3f9c0a12". Names stay distinct across reruns against the same database, so searches and name
    ''' rules do not meet earlier runs' rows.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A client of the seeded office (1) whose tax contact is the seeded user (2).</summary>
    Private Shared Function AddClient(firstName As String, lastName As String) As Integer
        ' The new client's key comes back in ReturnValue. The Assert passes the procedure's error
        ' text through, so a failure shows why.
        Dim saved = DataLayer().Client.Save(1, Nothing, Nothing, Unique("C"), Nothing, firstName, True, lastName, Nothing, 1, Nothing, 1, 2, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Return CInt(saved.ReturnValue)
    End Function

    <Fact>
    Public Sub Project_WorkflowActions_MoveStatusAssigneeAndTeamRole()
        ' A fresh tax authority and project type are made on each run, so the project below starts
        ' from a type no earlier run has touched. The type is tied to the authority by the
        ' authority's new key.
        Dim authority = DataLayer().TaxAuthority.Save(True, Nothing, Unique("IRS"))
        Assert.True(authority.Success, authority.ExtendedErrorMessage)
        Dim projectType = DataLayer().ProjectType.Save(15, 4, 1, False, True, False, Unique("T"), Nothing, "Individual return", authority.ReturnValue, 1)
        Assert.True(projectType.Success, projectType.ExtendedErrorMessage)
        Dim clientID As Integer = AddClient("Workflow", Unique("Client"))

        ' Saving with a Nothing key creates a new project for the new client and type, for tax
        ' year 2025.
        Dim project = DataLayer().Project.Save(Nothing, 1, 1, Nothing, 2, Nothing, "Return 2025", projectType.ReturnValue, 2025, 2025, Nothing, clientID, False, Nothing, Nothing)
        Assert.True(project.Success, project.ExtendedErrorMessage)
        Dim projectID As Integer? = project.ReturnValue

        ' A new project starts at its workflow's initial status with the client's tax contact.
        Dim simple = DataLayer().Project_SimpleList.Get(projectID)
        ' Both values come from the simple list. The status decides which workflow actions are
        ' offered, and the workflow type narrows them.
        Dim statusID As Integer? = simple.GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.ASSIGNEDTOWORKFLOWSTATUSID)
        Dim workflowTypeID As Integer? = simple.GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.WORKFLOWTYPEID)
        Assert.Equal(1, statusID)
        Assert.Equal(1, workflowTypeID)

        ' Two actions, each the one the project's current status offers: to the user as Frontloader,
        ' then to admin as Preparer.
        For Each move In {New With {.User = 2, .Role = 2, .Status = "Frontloading"}, New With {.User = 1, .Role = 3, .Status = "Preparing"}}
            ' The actions are asked for afresh on each pass, from the current statusID. Exactly
            ' one must be on offer, and that one is taken.
            Dim actions = DataLayer().WorkflowAction_SimpleList.Get(True, Nothing, statusID, workflowTypeID)
            Assert.True(actions.Success, actions.ExtendedErrorMessage)
            Assert.Equal(1, actions.Data.Rows.Count)
            Dim actionID As Integer? = actions.GetSingleValue(Of Integer?)(Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONID)
            ' Saving the action with move.User as assignee is what moves the project; its status
            ' name, assignee and team role are read back below.
            Dim saved = DataLayer().ProjectAction.Save(Nothing, projectID, actionID, move.User, False, Nothing, Nothing)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            Dim read = DataLayer().Project.Get(projectID)
            Assert.True(read.Success, read.ExtendedErrorMessage)
            Assert.Equal(move.Status, read.GetSingleValue(Of String)(Silos.Project.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME))
            Assert.Equal(move.User, read.GetSingleValue(Of Integer?)(Silos.Project.Fields.ASSIGNEDTOUID))
            Assert.Equal(move.Role, read.GetSingleValue(Of Integer?)(Silos.Project.Fields.ASSIGNEDTOTEAMROLEID))
            ' Reloads the status so the next pass asks for the actions of the status just reached.
            ' Without it, the second pass would search again from the initial status.
            statusID = DataLayer().Project_SimpleList.Get(projectID).GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.ASSIGNEDTOWORKFLOWSTATUSID)
        Next

        ' The Frontloader's work, handed on, is to be assessed.
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            ' Checked straight in the table. Convert.ToInt64 and 1L compare the count whatever
            ' integer type it comes back as.
            Dim cmd As New SqlCommand($"SELECT count(*) FROM projectquality WHERE projectid = {projectID} AND teamroleid = 2 AND teammemberuid = 2", conn)
            Assert.Equal(1L, Convert.ToInt64(cmd.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub ClientSearch_ReturnsOnlyTheClientsMatchingTheText()
        ' Both clients have unique last names, so a search for lastName can match only the first
        ' one.
        Dim lastName As String = Unique("Searchable")
        Dim foundID As Integer = AddClient("Alice", lastName)
        Dim otherID As Integer = AddClient("Bob", Unique("Other"))

        Dim found = DataLayer().Client_Search.Get(lastName, Nothing, False)
        Assert.True(found.Success, found.ExtendedErrorMessage)
        ' Exactly one row comes back, since the unique name rules out every other client in the
        ' database.
        Assert.Equal(1, found.Data.Rows.Count)
        Assert.Equal(foundID, found.GetSingleValue(Of Integer?)(Silos.Client_Search.Fields.CLIENTID))
        ' The client name is the first and last names joined by a space.
        Assert.Equal("Alice " & lastName, found.GetSingleValue(Of String)(Silos.Client_Search.Fields.CLIENTNAME))
        Assert.Equal("Main Office", found.GetSingleValue(Of String)(Silos.Client_Search.Fields.OFFICENAME))

        ' Another text is not answered from the first search's cache.
        Dim none = DataLayer().Client_Search.Get(lastName & "x", Nothing, False)
        ' lastName with "x" appended matches no client, so zero rows show that the new text itself
        ' was searched.
        Assert.Equal(0, none.Data.Rows.Count)
        ' A Nothing search text lists all clients, the other client included.
        Assert.Contains(otherID, From r In DataLayer().Client_Search.Get(Nothing, Nothing, False).Data.AsEnumerable() Select r.Field(Of Integer)(Silos.Client_Search.Fields.CLIENTID))
    End Sub

    <Fact>
    Public Sub DailyExchangeRateImport_StagesWithTheSourceAndCommits()
        ' A new source and series are made with unique names, so the series name in the CSV
        ' resolves to this series only.
        Dim source = DataLayer().ExchangeRateSource.Save(Nothing, Unique("Daily"), True)
        Assert.True(source.Success, source.ExtendedErrorMessage)
        Dim seriesName As String = Unique("GBPUSD")
        Assert.True(DataLayer().CurrencySeries.Save(2, Nothing, seriesName, source.ReturnValue).Success)

        ' The temp file gets a GUID name, and the Finally deletes it whether or not the asserts
        ' pass.
        Dim csvFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(csvFile, "Currency Series Name,Exchange Rate Date,Exchange Rate to USD" & vbCrLf &
                                $"{seriesName},2026-03-02,1.2675" & vbCrLf & $"{seriesName},2026-03-03,1.2712" & vbCrLf)
        Try
            ' As CSVImport_ExchangeRateDate's Import: clear, read, stamp the source, bulk copy, validate.
            Assert.True(DataLayer().ExchangeRateDateImport_Delete.Execute().Success)
            Dim model As New ImportFileModel(csvFile)
            ' RowNo, IsValid and ErrorMessage have Nothing as heading and are not read from the
            ' CSV; the three columns with headings map to its header line.
            model.AddColumn("RowNo", Nothing, GetType(Integer), Nothing)
            model.AddColumn("CurrencySeriesName", "Currency Series Name", GetType(String), 25)
            model.AddColumn("ExchangeRateDate", "Exchange Rate Date", GetType(Date), 50)
            model.AddColumn("ExchangeRateToUSD", "Exchange Rate to USD", GetType(Decimal), 25)
            model.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing)
            model.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing)
            Dim helper As New CSVImportHelper(model)
            ' The row callback answers every row with success, so every row read is kept.
            Dim result = helper.Import(Function(n, r) New SaveRowResult(Nothing, True))
            Assert.True(result.IsSuccess, result.ErrorMessage)
            ' The CSV carries no source, so this column is added after reading. Each row is then
            ' stamped with the new source's key before the bulk copy.
            helper.ImportData.Columns.Add("ExchangeRateSourceID", GetType(Integer))
            For Each r As DataRow In helper.ImportData.Rows
                r.SetField(Of Integer?)("ExchangeRateSourceID", source.ReturnValue)
            Next
            ' Copies the stamped rows into the ExchangeRateDateImport staging table.
            result = helper.SQLBulkCopy(tableName:="ExchangeRateDateImport")
            Assert.True(result.IsSuccess, result.ErrorMessage)
            Assert.True(DataLayer().ExchangeRateDateImport_Validate.Execute().Success)
            ' Both staged rows pass validation and none fails.
            Assert.Equal(2, DataLayer().ExchangeRateDate_ValidImport.Get().Data.Rows.Count)
            Assert.Equal(0, DataLayer().ExchangeRateDate_InvalidImport.Get().Data.Rows.Count)

            ' As the ExchangeRateDateImport screen's Save: the staged rows become daily rates of that source.
            Dim commit = DataLayer().ExchangeRateDate_Commit.Execute()
            Assert.True(commit.Success, commit.ExtendedErrorMessage)
            ' Reads this source's rates for March 2026, which holds both committed dates.
            Dim rates = DataLayer().ExchangeRateDate.Get(2, #2026-03-01#, #2026-03-31#, source.ReturnValue)
            Assert.True(rates.Success, rates.ExtendedErrorMessage)
            Assert.Equal(2, rates.Data.Rows.Count)
            ' GetValueOrDefault turns a null rate into 0, so a missing value cannot match 1.2712.
            Assert.Contains(1.2712D, From r In rates.Data.AsEnumerable() Select r.Field(Of Decimal?)(Silos.ExchangeRateDate.Fields.EXCHANGERATE).GetValueOrDefault)
        Finally
            File.Delete(csvFile)
        End Try
    End Sub

    <Fact>
    Public Sub DailyExchangeRateImport_SkipsABlankLine()
        Dim csvFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        ' Three lines follow the header, the middle one empty. The import reads two rows, so the
        ' empty line is skipped.
        File.WriteAllText(csvFile, "Currency Series Name,Exchange Rate Date,Exchange Rate to USD" & vbCrLf &
                                "GBPUSD,2026-03-02,1.2675" & vbCrLf & vbCrLf & "GBPUSD,2026-03-03,1.2712" & vbCrLf)
        Try
            Dim model As New ImportFileModel(csvFile)
            model.AddColumn("RowNo", Nothing, GetType(Integer), Nothing)
            model.AddColumn("CurrencySeriesName", "Currency Series Name", GetType(String), 25)
            model.AddColumn("ExchangeRateDate", "Exchange Rate Date", GetType(Date), 50)
            model.AddColumn("ExchangeRateToUSD", "Exchange Rate to USD", GetType(Decimal), 25)
            model.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing)
            model.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing)
            Dim helper As New CSVImportHelper(model)
            ' Unlike the test above, this import runs without a row callback.
            Dim result = helper.Import()
            Assert.True(result.IsSuccess, result.ErrorMessage)
            Assert.Equal(2, helper.ImportData.Rows.Count)
        Finally
            File.Delete(csvFile)
        End Try
    End Sub

    <Fact>
    Public Sub UserDetails_ReadWorkingHoursAndLeaveApproverAsTheScreenReadsThem()
        ' As DBUser/Details loads a user: the seeded user works 8 hours and admin approves the leave.
        Dim user = DataLayer().DBUser_Internal.Get(2)
        Assert.True(user.Success, user.ExtendedErrorMessage)
        Assert.True(user.IsSingleRow)
        ' Seeded user 2 works 8 hours and has user 1 as leave approver, and user 1 carries the
        ' leave approver flag.
        Assert.Equal(8, user.GetSingleValue(Of Integer?)(Silos.DBUser_Internal.Fields.WORKINGHOURS, True))
        Assert.Equal(1, user.GetSingleValue(Of Integer?)(Silos.DBUser_Internal.Fields.LEAVEAPPROVERUID, True))
        Assert.True(DataLayer().DBUser_Internal.Get(1).GetSingleValue(Of Boolean)(Silos.DBUser_Internal.Fields.ISLEAVEAPPROVER, True))
    End Sub

    <Fact>
    Public Sub EveryEnumBackedTable_HoldsItsEnumsIDs()
        Dim enumsType As Type = GetType(TELRAREL.Common.DAL.Constants.Enums)
        Dim missing As New List(Of String)
        Dim checkedTables As Integer = 0
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            For Each e As Type In enumsType.GetNestedTypes().Where(Function(t) t.IsEnum)
                ' The table name is the enum's name in lower case. It counts as a lookup table
                ' only if both its id column and its name column exist in the current schema, so
                ' the count must be 2.
                Dim table As String = e.Name.ToLowerInvariant()
                ' A lookup table: the enum's id and name columns.
                Dim cmd As New SqlCommand($"SELECT count(*) FROM information_schema.columns WHERE table_schema = current_schema() AND table_name = '{table}' AND column_name IN ('{table}id', '{table}name')", conn)
                If Convert.ToInt32(cmd.ExecuteScalar()) < 2 Then Continue For
                checkedTables += 1
                Dim ids As New HashSet(Of Integer)
                ' Every id in the table is read into a set for the membership checks below.
                Using reader = New SqlCommand($"SELECT {table}id FROM {table}", conn).ExecuteReader()
                    While reader.Read()
                        ids.Add(reader.GetInt32(0))
                    End While
                End Using
                ' Negative members are filters (All, AllNotComplete), not rows.
                For Each value As Integer In [Enum].GetValues(e).Cast(Of Integer)().Where(Function(v) v > 0)
                    ' Each positive member missing from the table is recorded as "<table> <value>
                    ' (<member name>)".
                    If Not ids.Contains(value) Then missing.Add($"{table} {value} ({[Enum].GetName(e, value)})")
                Next
            Next
        End Using
        ' More than 50 tables must be found. Otherwise a schema query matching nothing would leave
        ' missing empty, and the test would pass without checking anything.
        Assert.True(checkedTables > 50, $"{checkedTables} enum-backed tables found")
        ' All missing ids are gathered before this single check, so one run lists every gap.
        Assert.Empty(missing)
    End Sub

End Class
