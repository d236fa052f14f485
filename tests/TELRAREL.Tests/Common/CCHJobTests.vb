Imports System.IO
Imports Npgsql
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports Xunit

''' <summary>
''' The CCH Axcess stand-in on its own port with its own data folder, as a process of its own (as
''' .ci/start runs it); the CCH remote server row points at it while the tests run.
''' </summary>
Public Class CCHAxcessFixture
    Implements IDisposable
    ''' <summary>
    ''' The service listens on this fixed port, which the constructor polls and writes into
    ''' remoteserver row 4, so the port in this URL and the port in the poll must match.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:5096/"
    ''' <summary>
    ''' The Guid in "N" format gives 32 hex digits with no dashes, so each fixture instance gets its
    ''' own folder. Tests read the clients.json and returns files the service writes here.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), $"telrarel-cch-tests-{Guid.NewGuid():N}")
    Private ReadOnly _service As Process
    ''' <summary>
    ''' Holds the servername that row 4 had before the fixture took it over, so Dispose can put it
    ''' back.
    ''' </summary>
    Private ReadOnly _serverName As String

    Public Sub New()
        ' Starts the current process's main executable again, with arguments naming CCHAxcess.exe,
        ' the URL and the data folder. UseShellExecute is False so the executable is started
        ' directly, and the working directory is the test binaries folder.
        _service = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, $"CCHAxcess.exe --url {Url} --data {DataFolder}") With {
            .UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        ' Polls up to 40 times, 250 ms apart (about 10 seconds), until a TCP connect succeeds. If
        ' every attempt fails, the constructor still carries on, and the jobs fail later when they
        ' can't reach the port.
        For i As Integer = 1 To 40
            Try
                ' A connection that opens and is disposed straight away is enough to show the
                ' listener is up.
                Using client As New Net.Sockets.TcpClient("127.0.0.1", 5096)
                    Exit For
                End Using
            Catch ex As Net.Sockets.SocketException
                ' Only SocketException is caught and retried; any other exception ends the
                ' fixture's construction.
                Threading.Thread.Sleep(250)
            End Try
        Next
        ' Reads the current value before the update below replaces it. With no row 4,
        ' ExecuteScalar gives Nothing and CStr keeps it Nothing.
        _serverName = CStr(Sql("SELECT servername FROM remoteserver WHERE remoteserverid = 4"))
        ' Every job that reads remote server row 4 now calls the service at Url instead.
        Sql("UPDATE remoteserver SET servername = @p0 WHERE remoteserverid = 4", Url)
    End Sub

    ''' <summary>
    ''' Runs one statement on the test database; the first column of its first row.
    ''' </summary>
    Public Shared Function Sql(statement As String, ParamArray values As Object()) As Object
        ' Opens a fresh connection on each call. The database name comes from TELRAREL_DB and
        ' falls back to telrarel; host, port and login are fixed.
        Using connection As New NpgsqlConnection($"Host=127.0.0.1;Port=5432;Database={If(Environment.GetEnvironmentVariable("TELRAREL_DB"), "telrarel")};Username=telrarel;Password=telrarel")
            connection.Open()
            Using command As New NpgsqlCommand(statement, connection)
                ' Values bind by position as p0, p1 and so on. For example, Sql("... WHERE
                ' clientid = @p0", 7) binds 7 to @p0.
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue($"p{i}", values(i))
                Next
                ' ExecuteScalar returns the first column of the first row, Nothing when no row
                ' comes back, and DBNull for a SQL NULL.
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Restores row 4 first, then kills the service and waits for it to exit before releasing the
    ''' Process handle.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Sql("UPDATE remoteserver SET servername = @p0 WHERE remoteserverid = 4", _serverName)
        _service.Kill()
        _service.WaitForExit()
        _service.Dispose()
    End Sub
End Class

''' <summary>
''' The CCH jobs through JobManager, as the job manager runs them, against the CCH Axcess stand-in.
''' </summary>
Public Class CCHJobTests
    Implements IClassFixture(Of CCHAxcessFixture)

    ''' <summary>
    ''' The three scheduled job IDs passed to JobManager.Execute; each test runs one or more of
    ''' them.
    ''' </summary>
    Private Const ClientExportJobID As Integer = Enums.DBScheduleJob.CustomCCHClientExportzalvonixTELRAREL
    Private Const TaxReturnImportJobID As Integer = Enums.DBScheduleJob.CustomCCHTaxReturnImportzalvonixTELRAREL
    Private Const TaxReturnExportJobID As Integer = Enums.DBScheduleJob.CustomCCHTaxReturnExportzalvonixTELRAREL
    Private ReadOnly _cch As CCHAxcessFixture

    Public Sub New(fixture As CCHAxcessFixture)
        _cch = fixture
        ' RENNONOR.DataLayer is shared, so it is opened only when nothing has opened it yet. A
        ' connection set up earlier by another test class is reused as it is.
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            ' The host and port go in one comma-separated string. A failed open fails every test
            ' in the class from the constructor.
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
    End Sub

    ''' <summary>
    ''' Creates a client with only its reference and names filled in, and returns the new ID from
    ''' ReturnValue. A failed save fails the test with the extended error text.
    ''' </summary>
    Private Shared Function NewClient(clientRef As String, firstName As String, lastName As String) As Integer
        Dim saved = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, clientRef, Nothing, firstName, True, lastName, Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Return CInt(saved.ReturnValue)
    End Function

    <Fact>
    Public Sub ClientExport_CreatesTheReadyClientInCCHAndLogsItSent()
        ' TickCount Mod 1000000 keeps at most six digits, e.g. 123456789 gives "CX456789". A
        ' negative TickCount keeps its sign, e.g. "CX-456789".
        Dim clientRef As String = $"CX{Environment.TickCount Mod 1000000}"
        Dim clientID As Integer = NewClient(clientRef, "Ann", "Export")
        ' Flags the client as ready to send; the last assertion checks that the export clears this
        ' flag again.
        Dim ready = RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(clientID)
        Assert.True(ready.Success, ready.ExtendedErrorMessage)

        ' Runs the job synchronously; the returned result carries Result, JobErrorMessage and
        ' Information.
        Dim result = JobManager.Execute(jobID:=ClientExportJobID)

        Assert.True(Enums.EventStatus.Completed = result.Result, result.JobErrorMessage & result.Information)
        ' clients.json is a JSON object keyed by client reference. The indexer gives Nothing when
        ' the reference is absent, which the next assertion catches.
        Dim held = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(_cch.DataFolder, "clients.json")))(clientRef)
        Assert.NotNull(held)
        Assert.Equal("Export", held("Individual").Value(Of String)("LastName"))
        ' NewClient passes no office, yet the exported client must carry "Main Office".
        Assert.Equal("Main Office", held("Individual").Value(Of String)("OfficeName"))
        ' Only the newest export log row for this client, the one with the highest
        ' clientexportlogid, has to show Sent.
        Assert.Equal(CInt(TELRAREL.Common.DAL.Constants.Enums.CCHClientExportStatus.Sent), CInt(CCHAxcessFixture.Sql("SELECT clientexportstatusid FROM cchclientexportlog WHERE clientid = @p0 ORDER BY clientexportlogid DESC LIMIT 1", clientID)))
        Assert.False(CBool(CCHAxcessFixture.Sql("SELECT isreadytosendtocch FROM client WHERE clientid = @p0", clientID)))
    End Sub

    <Fact>
    Public Sub ClientExport_WithAPasswordCCHRefuses_EndsAndRecordsTheLoginFailure()
        ' Clearing the RemoteServer cache makes the data layer read the wrong password from the
        ' table instead of a cached row.
        CCHAxcessFixture.Sql("UPDATE remoteserver SET loginpassword = 'wrong' WHERE remoteserverid = 4")
        RENNONOR.DataLayer.RemoteServer.CacheItemList.Clear()
        Try
            ' Runs the job on a worker thread, so a job that keeps trying to log in is bounded by
            ' the 30-second Wait below instead of holding up the test run.
            Dim run = Task.Run(Function() JobManager.Execute(jobID:=ClientExportJobID))

            ' Wait returns False on timeout, and the test then fails before run.Result is read.
            Assert.True(run.Wait(30000), "The job is still logging in")
            Assert.NotEqual(Enums.EventStatus.Completed, run.Result.Result)
            ' The failure must stamp config.cchloginfailuredatetime; a NULL comes back as DBNull
            ' and fails IsType(Of Date).
            Assert.IsType(Of Date)(CCHAxcessFixture.Sql("SELECT cchloginfailuredatetime FROM config"))
        Finally
            ' Runs even when an assertion fails. It restores the password, clears the failure
            ' stamp and clears both caches, so the other tests log in normally.
            CCHAxcessFixture.Sql("UPDATE remoteserver SET loginpassword = 'telrarel' WHERE remoteserverid = 4")
            CCHAxcessFixture.Sql("UPDATE config SET cchloginfailuredatetime = NULL")
            RENNONOR.DataLayer.RemoteServer.CacheItemList.Clear()
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A return for the client that the stand-in holds in the Training office, rolled over into taxYear.
    ''' </summary>
    Private Function HoldReturn(clientRef As String, taxYear As Integer) As String
        ' CreateDirectory does nothing if the folder already exists. The return file is named
        ' after the client reference.
        Directory.CreateDirectory(Path.Combine(_cch.DataFolder, "returns"))
        Dim fileName As String = Path.Combine(_cch.DataFolder, "returns", $"{clientRef}.xml")
        ' Writes one ReturnHeader. ControlNumber starts at 0, and the export test checks that
        ' CCH's copy later holds the tax return ID.
        Call New XDocument(
            New XElement("TaxReturn",
                New XElement("ReturnHeader", New XAttribute("ClientID", clientRef), New XAttribute("TaxYear", taxYear), New XAttribute("ReturnType", "I"),
                             New XAttribute("ReturnGroupName", "Standard"), New XAttribute("Country", "US"), New XAttribute("OfficeName", "Training"),
                             New XAttribute("BusinessUnitName", "Tax"), New XAttribute("ConfigurationSet", "Default"), New XAttribute("ReturnVersion", 1),
                             New XAttribute("EINorSSN", "123-45-6789"), New XAttribute("ControlNumber", 0)))).Save(fileName)
        Return fileName
    End Function

    <Fact>
    Public Sub TaxReturnImport_ImportsTheRolledOverReturnAsATaxReturn()
        Dim clientRef As String = $"CI{Environment.TickCount Mod 1000000}"
        Dim clientID As Integer = NewClient(clientRef, "Ian", "Import")
        ' The return is for the previous calendar year.
        Dim taxYear As Integer = Date.Today.Year - 1
        HoldReturn(clientRef, taxYear)

        Dim result = JobManager.Execute(jobID:=TaxReturnImportJobID)

        Assert.True(Enums.EventStatus.Completed = result.Result, result.JobErrorMessage & result.Information)
        ' The import log key is the tax year, "I", the client reference and the version. For
        ' reference CI123 and version 1, that is {taxYear}I:CI123:V1.
        Dim cchReturnID As String = $"{taxYear}I:{clientRef}:V1"
        Assert.Equal(1, CInt(CCHAxcessFixture.Sql("SELECT cchimportstatusid FROM cchtaxreturnimportlog WHERE cchreturnid = @p0", cchReturnID)))
        ' Exactly one taxreturn row for the client and year must exist, so the import creates the
        ' return once.
        Assert.Equal(1L, CLng(CCHAxcessFixture.Sql("SELECT count(*) FROM taxreturn WHERE clientid = @p0 AND taxyear = @p1", clientID, taxYear)))
    End Sub

    <Fact>
    Public Sub TaxReturnExport_SendsTheImportedReturnBackToCCH()
        Dim clientRef As String = $"CE{Environment.TickCount Mod 1000000}"
        Dim clientID As Integer = NewClient(clientRef, "Eve", "Export")
        ' Keeps the file path so the written-back ControlNumber can be read after the export.
        Dim returnFile As String = HoldReturn(clientRef, Date.Today.Year - 1)
        ' The import has to run first so that a taxreturn row exists to queue for export.
        Assert.True(Enums.EventStatus.Completed = JobManager.Execute(jobID:=TaxReturnImportJobID).Result)
        ' The client is new, so its only taxreturn row is the one just imported.
        Dim taxReturnID As Integer = CInt(CCHAxcessFixture.Sql("SELECT taxreturnid FROM taxreturn WHERE clientid = @p0", clientID))
        Dim ready = RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing)
        Assert.True(ready.Success, ready.ExtendedErrorMessage)

        Dim result = JobManager.Execute(jobID:=TaxReturnExportJobID)

        ' Other returns queued by other tests, with no return in CCH, fail on their own.
        Assert.True(result.Result <> Enums.EventStatus.AbortedWithCriticalError, $"{result.Result}: {result.JobErrorMessage}{result.Information}")
        ' The newest export log row for this return must carry status 12, the value the Training
        ' office test also expects.
        Assert.Equal(12, CInt(CCHAxcessFixture.Sql("SELECT cchexportstatusid FROM cchtaxreturnexportlog WHERE taxreturnid = @p0 ORDER BY taxreturnexportlogid DESC LIMIT 1", taxReturnID)))
        ' The export writes the tax return ID into the header's ControlNumber, replacing the 0
        ' that HoldReturn wrote.
        Assert.Equal(CStr(taxReturnID), XDocument.Load(returnFile).Descendants("ReturnHeader").First().Attribute("ControlNumber").Value)
    End Sub

End Class
