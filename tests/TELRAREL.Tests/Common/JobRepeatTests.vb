Imports System.IO
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports Xunit

''' <summary>
''' Jobs run twice over data made as the screens make it: each mail, report and export goes once to
''' what asks for it (the mail server of .ci/run, the CCH Axcess stand-in of CCHAxcessFixture).
''' </summary>
Public Class JobRepeatTests
    Implements IClassFixture(Of CCHAxcessFixture)

    ''' <summary>
    ''' Same mail folder as the other mail tests; each run's mails are picked out by comparing file
    ''' lists.
    ''' </summary>
    Private Const MailFolder As String = "/tmp/telrarel-mail/new"
    Private ReadOnly _cch As CCHAxcessFixture
    ''' <summary>
    ''' Tick count mod one million, added to names and addresses so this run's rows and mails cannot
    ''' be mistaken for those left by earlier runs on the same database. For example, a tick count
    ''' of 123456789 gives "456789". A negative tick count gives a tag that starts with a minus
    ''' sign.
    ''' </summary>
    Private ReadOnly _tag As String = $"{Environment.TickCount Mod 1000000}"

    ''' <summary>
    ''' xUnit passes in the one CCHAxcessFixture shared by every test in this class; its DataFolder
    ''' is where the exported clients and returns are read.
    ''' </summary>
    Public Sub New(fixture As CCHAxcessFixture)
        _cch = fixture
        Dim service As New AppDBService()
        RENNONOR.DataLayer = service
        Assert.True(service.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"), service.DBConnection.ConnectionError)
    End Sub

    ''' <summary>
    ''' Both Completed and CompletedWithWarnings pass. The message carries the job ID, the status
    ''' and the result text, so a failing repeat shows which job it was.
    ''' </summary>
    Private Shared Sub AssertRan(jobID As Integer)
        Dim result = JobManager.Execute(jobID:=jobID)
        Assert.True(result.Result = Enums.EventStatus.Completed OrElse result.Result = Enums.EventStatus.CompletedWithWarnings, $"{jobID} {result.Result}: {result.ResultText}")
    End Sub

    ''' <summary>The mail files not among those given, as text.</summary>
    Private Shared Function NewMails(before As HashSet(Of String)) As List(Of String)
        Return (From f In Directory.GetFiles(MailFolder) Where Not before.Contains(f) Select File.ReadAllText(f)).ToList
    End Function

    Private Shared Function MailFiles() As HashSet(Of String)
        Return New HashSet(Of String)(Directory.GetFiles(MailFolder))
    End Function

    ''' <summary>A client as the Client screen saves it (e-mail and SSN in its composite fields).</summary>
    Private Function NewClient(name As String, Optional ssn As String = Nothing) As Integer
        Dim saved = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, $"{name}{_tag}", Nothing, name, True, "Repeat", Nothing, 1, Nothing, Nothing, Nothing, False, 1, Nothing, False, $"{name.ToLower}{_tag}@127.0.0.1", ssn, False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Return CInt(saved.ReturnValue)
    End Function

    Private Shared Function NewTaxReturn(clientID As Integer) As Integer
        ' The return is for the previous calendar year; the imported return later uses the same
        ' Date.Today.Year - 1, so the two agree.
        Dim saved = RENNONOR.DataLayer.TaxReturn_Start.Save(Nothing, clientID, Date.Today.Year - 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Return CInt(saved.ReturnValue)
    End Function

    <Fact>
    Public Sub ConsentEmailer_MailsEachConsentedReturnOnce()
        Dim consented As Integer = NewTaxReturn(NewClient("Consent"))
        NewTaxReturn(NewClient("Silent"))
        ' Only the first return gets consent; the second client's return is the control that must
        ' get no mail.
        Dim saved = RENNONOR.DataLayer.TaxReturn_TermsConsent.Save(consented, 1, Nothing, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim before = MailFiles()

        ' The job runs twice, and Assert.Single below fails if the second run mails the consented
        ' return again.
        AssertRan(1318)
        AssertRan(1318)

        Dim mails = NewMails(before)
        Assert.Single(mails, Function(m) m.Contains($"X-RcptTo: consent{_tag}@127.0.0.1"))
        Assert.DoesNotContain(mails, Function(m) m.Contains($"X-RcptTo: silent{_tag}@127.0.0.1"))
    End Sub

    <Fact>
    Public Sub DataSubmissionReport_IsMadeOncePerSubmittedReturn_WithTheClientsEmail()
        Dim submitted As Integer = NewTaxReturn(NewClient("Submit"))
        Dim open As Integer = NewTaxReturn(NewClient("Open"))
        ' Only this return is confirmed; the other stays open and must get no report.
        Dim confirmed = RENNONOR.DataLayer.TaxReturn_Confirm.Execute(submitted, False, Nothing, Nothing)
        Assert.True(confirmed.Success, confirmed.ExtendedErrorMessage)

        AssertRan(1270)
        AssertRan(1270)

        ' One taxreturnfile row after two runs shows the report was made once; zero rows for the
        ' open return shows unconfirmed returns are skipped.
        Assert.Equal(1L, CLng(CCHAxcessFixture.Sql("SELECT count(*) FROM taxreturnfile WHERE taxreturnid = @p0", submitted)))
        Assert.Equal(0L, CLng(CCHAxcessFixture.Sql("SELECT count(*) FROM taxreturnfile WHERE taxreturnid = @p0", open)))
        ' The e-mail is read through the same stored function, which yields the client's address
        ' saved by NewClient.
        Assert.Equal($"submit{_tag}@127.0.0.1", CStr(CCHAxcessFixture.Sql("SELECT emailaddress FROM usp_gettaxreturn_datasubmissionreport(p_taxreturnid => @p0)", submitted)))
    End Sub

    Private Shared Function IsDue(jobID As Integer) As Boolean
        ' The cache is expired first, so the task list is read fresh and reflects the ready flag
        ' that was just set.
        RENNONOR.DataLayer.ExpireAllCache()
        ' A job is due when its JOBID appears in the task list.
        Return RENNONOR.DataLayer.DBScheduleJob_TaskList.Get().Data.AsEnumerable.Any(Function(r) r.Field(Of Integer)("JOBID") = jobID)
    End Function

    <Fact>
    Public Sub CCHExports_CarrySSNAndEmail_AreDueOnceQueued_AndAFailedOneIsQueuedAgain()
        Dim clientID As Integer = NewClient("Cch", "123-45-6789")
        Dim clientRef As String = $"Cch{_tag}"
        ' Marking the client ready is what makes job 1395 due.
        Dim ready = RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(clientID, 1)
        Assert.True(ready.Success, ready.ExtendedErrorMessage)
        Assert.True(IsDue(1395))

        AssertRan(1395)

        ' The fixture keeps exported clients in clients.json, keyed by client reference; the SSN
        ' and the first e-mail entry must match what NewClient saved.
        Dim held = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(_cch.DataFolder, "clients.json")))(clientRef)
        Assert.Equal("123-45-6789", held("Individual").Value(Of String)("FederalTaxID"))
        Assert.Equal($"cch{_tag}@127.0.0.1", held("EmailList")(0).Value(Of String)("EmailAddress"))

        ' Sent again, the test database may not update a client outside CCH's Training office: it fails.
        Assert.True(RENNONOR.DataLayer.Client_ReadyToSendToCCH.Execute(clientID, 1).Success)
        ' The second export is rejected, and the job reports CompletedWithErrors instead of
        ' aborting.
        Assert.Equal(Enums.EventStatus.CompletedWithErrors, JobManager.Execute(jobID:=Enums.DBScheduleJob.CustomCCHClientExportzalvonixTELRAREL).Result)
        ' A failed export clears the client's ready flag and stores the response text, so the
        ' client is not sent again on every run.
        Assert.False(CBool(CCHAxcessFixture.Sql("SELECT isreadytosendtocch FROM client WHERE clientid = @p0", clientID)))
        Assert.Contains("Training office", CStr(CCHAxcessFixture.Sql("SELECT cchresponsetext FROM usp_getclient(p_clientid => @p0)", clientID)))

        ' The return CCH rolled over is imported, marked ready and fails while CCH has no such return.
        Dim taxYear As Integer = Date.Today.Year - 1
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Path.Combine(_cch.DataFolder, "returns"))
        Dim returnFile As String = Path.Combine(_cch.DataFolder, "returns", $"{clientRef}.xml")
        ' The header carries the client reference and tax year that the import matches on.
        ' EINorSSN is left empty here; the last checks read it back filled with the client's SSN.
        Dim header As New XElement("ReturnHeader", New XAttribute("ClientID", clientRef), New XAttribute("TaxYear", taxYear), New XAttribute("ReturnType", "I"),
                                   New XAttribute("ReturnGroupName", "Standard"), New XAttribute("Country", "US"), New XAttribute("OfficeName", "Training"),
                                   New XAttribute("BusinessUnitName", "Tax"), New XAttribute("ConfigurationSet", "Default"), New XAttribute("ReturnVersion", 1),
                                   New XAttribute("EINorSSN", ""), New XAttribute("ControlNumber", 0))
        Call New XDocument(New XElement("TaxReturn", header)).Save(returnFile)
        ' The import job creates the taxreturn row for this client.
        AssertRan(1389)
        Dim taxReturnID As Integer = CInt(CCHAxcessFixture.Sql("SELECT taxreturnid FROM taxreturn WHERE clientid = @p0", clientID))
        ' concat_ws joins first name, last name and return type ID with spaces, skipping nulls, so
        ' one query checks all three.
        Assert.Equal("Cch Repeat 4", CStr(CCHAxcessFixture.Sql("SELECT concat_ws(' ', firstname, lastname, taxreturntypeid) FROM taxreturn WHERE taxreturnid = @p0", taxReturnID)))
        ' With the file moved away, the fixture holds no such return, so the next export fails.
        File.Move(returnFile, returnFile & ".away")
        Assert.True(RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing, 1).Success)
        Assert.True(IsDue(1391))
        AssertRan(1391)
        ' The failed export sets isnotreadytosendtocch on the return.
        Assert.True(CBool(CCHAxcessFixture.Sql("SELECT isnotreadytosendtocch FROM taxreturn WHERE taxreturnid = @p0", taxReturnID)))

        ' Marked ready again, it goes once CCH holds the return.
        File.Move(returnFile & ".away", returnFile)
        ' Marking the return ready again after the failure must succeed, or the return could never
        ' be resent.
        Dim again = RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.Execute(taxReturnID, Nothing, 1)
        Assert.True(again.Success, again.ExtendedErrorMessage)
        AssertRan(1391)

        ' Only the newest export log row is read (highest ID first), so it reflects the second,
        ' successful export.
        Assert.Equal(12, CInt(CCHAxcessFixture.Sql("SELECT cchexportstatusid FROM cchtaxreturnexportlog WHERE taxreturnid = @p0 ORDER BY taxreturnexportlogid DESC LIMIT 1", taxReturnID)))
        ' The export writes back to the same file, so the sent SSN and e-mail are read from it.
        Dim sent = XDocument.Load(returnFile)
        Assert.Equal("123-45-6789", sent.Descendants("ReturnHeader").First().Attribute("EINorSSN").Value)
        Assert.Contains(sent.Descendants("FieldData"), Function(f) f.Attribute("Value").Value = $"cch{_tag}@127.0.0.1")
    End Sub

    <Fact>
    Public Sub SecurityRefresh_MailsWhatEachRequestAsksOnce_AndADroppedUserCannotLogIn()
        ' ReturnValue is the new staff user's ID.
        Dim staff = RENNONOR.DataLayer.DBUser.Save(Nothing, $"staff{_tag}@127.0.0.1", True, "SR", $"staff{_tag}", 5, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Staff Repeat", Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        Assert.True(staff.Success, staff.ExtendedErrorMessage)
        Dim staffID As Integer = CInt(staff.ReturnValue)
        ' A web user, as the web site signs one up.
        Dim webID As Integer = CInt(CCHAxcessFixture.Sql("INSERT INTO dbuser (username, displayname, emailaddress, isactive, userroleid, iswebuser) VALUES (@p0, 'Web Repeat', @p0, true, 4, true) RETURNING dbuserid", $"web{_tag}@127.0.0.1"))
        ' Each user gets one pending request: two-factor setup for the staff user, e-mail
        ' verification for the web user.
        Assert.True(RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorRequest.Execute(staffID).Success)
        Assert.True(RENNONOR.DataLayer.DBUser_VerifyRequest.Execute(webID).Success)
        Dim before = MailFiles()

        ' Two runs again; the Single checks below fail if the second run repeats either mail.
        AssertRan(1144)
        AssertRan(1144)

        Dim staffMails = NewMails(before).Where(Function(m) m.Contains($"X-RcptTo: staff{_tag}@127.0.0.1")).ToList
        Dim webMails = NewMails(before).Where(Function(m) m.Contains($"X-RcptTo: web{_tag}@127.0.0.1")).ToList
        Assert.Single(staffMails, Function(m) m.Contains("Two Factor Authentication Setup"))
        Assert.Single(webMails)
        Assert.Contains("Subject: Verify your", webMails(0))

        ' Made inactive, the staff user's login role is dropped once and can no longer log in.
        Dim login As String = $"TELRAREL_staff{_tag}"
        ' Before deactivation, the user's login role exists and can log in.
        Assert.True(CBool(CCHAxcessFixture.Sql("SELECT rolcanlogin FROM pg_roles WHERE rolname = @p0", login)))
        CCHAxcessFixture.Sql("UPDATE dbuser SET isactive = false WHERE dbuserid = @p0", staffID)
        AssertRan(1144)
        Assert.False(CBool(CCHAxcessFixture.Sql("SELECT rolcanlogin FROM pg_roles WHERE rolname = @p0", login)))
        ' On a further run, the dropped login no longer appears in the information or result text.
        Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.SecurityRefreshzalvonixTELRAREL)
        Assert.DoesNotContain($"'{login}'", result.Information & result.ResultText)
        ' The role row remains with rolcanlogin false, so it is dropped here. The double quotes
        ' keep the mixed-case name exact.
        CCHAxcessFixture.Sql($"DROP ROLE ""{login}""")
    End Sub

End Class
