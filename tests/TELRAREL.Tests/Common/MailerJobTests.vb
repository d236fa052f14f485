Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports Xunit

''' <summary>
''' The mailing jobs' rules, run through JobManager.Execute against the mail server .ci/run starts on
''' 127.0.0.1:8025 (each mail a file in /tmp/telrarel-mail/new).
''' </summary>
Public Class MailerJobTests

    Private Const MailFolder As String = "/tmp/telrarel-mail/new"
    Private Const SecurityRefreshJobID As Integer = Enums.DBScheduleJob.SecurityRefreshzalvonixTELRAREL
    Private Const PlainUserID As Integer = 2

    Public Sub New()
        Dim service As New AppDBService()
        RENNONOR.DataLayer = service
        Assert.True(service.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"), service.DBConnection.ConnectionError)
    End Sub

    ''' <summary>The mail files there are now, to tell the mails of a run from those before it.</summary>
    Private Shared Function MailFiles() As HashSet(Of String)
        Return New HashSet(Of String)(IO.Directory.GetFiles(MailFolder))
    End Function

    ''' <summary>The mails received since the given mail files, as text.</summary>
    Private Shared Function MailsSince(before As HashSet(Of String)) As List(Of String)
        Return (From f In IO.Directory.GetFiles(MailFolder) Where Not before.Contains(f) Select IO.File.ReadAllText(f)).ToList
    End Function

    Private Shared Sub AssertRan(result As Models.JobExecutionResult)
        Assert.True(result.Result = Enums.EventStatus.Completed OrElse result.Result = Enums.EventStatus.CompletedWithWarnings, result.ResultText)
    End Sub

    <Fact>
    Public Sub SecurityRefresh_MailsATemporaryPasswordOnlyToTheUserWhoseResetIsPending()
        ' A first run settles every user (one with no login yet is sent a password too).
        AssertRan(JobManager.Execute(jobID:=SecurityRefreshJobID))
        ' As the Users list's Reset Password does.
        Dim reset = RENNONOR.DataLayer.DBUser_AdminPasswordResetRequest.Execute(PlainUserID, False)
        Assert.True(reset.Success, reset.ExtendedErrorMessage)
        Dim start = MailFiles()

        AssertRan(JobManager.Execute(jobID:=SecurityRefreshJobID))

        Dim sent = MailsSince(start).Where(Function(m) m.Contains("Subject: Your Total Tax login details")).ToList
        Assert.Contains(sent, Function(m) m.Contains("X-RcptTo: user@127.0.0.1"))
        Assert.DoesNotContain(sent, Function(m) m.Contains("X-RcptTo: admin@127.0.0.1"))
    End Sub

    <Fact>
    Public Sub SecurityRefresh_VerifyLinkCarriesAWorkflowTypeNameWithASpaceEncoded()
        ' A web user of a client on the Tax Briefing workflow, waiting for its verification mail.
        Dim userName As String = $"briefing{Environment.TickCount Mod 1000000}"
        Dim userID = CInt(CCHAxcessFixture.Sql("INSERT INTO dbuser (username, displayname, emailaddress, dbuserstatusid, validationcode, iswebuser) VALUES (@p0, 'Web Briefing', @p1, 1, 'V1', true) RETURNING dbuserid", userName, $"{userName}@127.0.0.1"))
        CCHAxcessFixture.Sql("INSERT INTO client (dbuserid, officeid, workflowtypeid) VALUES (@p0, 1, 10)", userID)
        Dim start = MailFiles()

        AssertRan(JobManager.Execute(jobID:=SecurityRefreshJobID))

        Dim sent = MailsSince(start).Single(Function(m) m.Contains($"X-RcptTo: {userName}@127.0.0.1") AndAlso m.Contains("VerifyEmail"))
        Assert.Contains("&WT=Tax+Briefing""", sent)
        Assert.Contains("/?WT=Tax+Briefing""", sent)
    End Sub

End Class
