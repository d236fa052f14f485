Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs
Imports Xunit

''' <summary>
''' Jobs run through JobManager.Execute against the hosts .ci/run starts: the mail server on
''' 127.0.0.1:8025 (each mail a file in /tmp/telrarel-mail/new) and azurite on 127.0.0.1:10000.
''' </summary>
Public Class JobHostTests

    ''' <summary>
    ''' Each test lists the mail files in this folder before and after a job, so only the mails that
    ''' run produced are checked; Directory.GetFiles throws if the folder does not exist.
    ''' </summary>
    Private Const MailFolder As String = "/tmp/telrarel-mail/new"

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this constructor points the shared
    ''' RENNONOR.DataLayer at a fresh AppDBService before every test; if OpenConn returns False, the
    ''' test fails with the connection's error text as its message.
    ''' </summary>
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
        ' Full paths are compared against the earlier set, so a file that was already there is
        ' skipped even if it was rewritten. Each new file is read whole, headers included, so the
        ' X-RcptTo and Subject lines can be matched as text.
        Return (From f In IO.Directory.GetFiles(MailFolder) Where Not before.Contains(f) Select IO.File.ReadAllText(f)).ToList
    End Function

    <Fact>
    Public Sub WebsiteActionNotification_MailsTheAlertAddress()
        Dim start = MailFiles()
        Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.WebsiteActionNotificationzalvonixTELRAREL)
        Assert.True(result.Result = Enums.EventStatus.Completed, result.ResultText)
        ' A mail counts only if the same message holds both the recipient header for
        ' RENNONOR.AlertEmailAddress and that subject; any other mails from the run are ignored.
        Assert.Contains(MailsSince(start), Function(m) m.Contains($"X-RcptTo: {RENNONOR.AlertEmailAddress}") AndAlso m.Contains("Subject: Total Tax Website Online"))
    End Sub

    <Fact>
    Public Sub FileRefDeleteOrphans_DeletesTheStoredFileAndItsRecord()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "an orphan")
        Dim upload = FileUploadHelper.UploadFile(file, Enums.FileSubType.TemplateFile, Nothing, Nothing, Nothing, False, Nothing)
        Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
        Dim storage As New BlobStorageHelper(BlobStorageHelper.FileRefBlobType_enum.Output)
        ' Reading the blob back first shows the upload reached storage, so its later absence comes
        ' from the job and not from a failed upload.
        Assert.Equal("an orphan", New IO.StreamReader(storage.DownloadMemoryStream(upload.FileRefID.ToString).memoryStream).ReadToEnd)

        Dim result = JobManager.Execute(jobID:=Enums.DBScheduleJob.DeleteOrphanFileRefszalvonixTELRAREL)

        Assert.True(result.Result = Enums.EventStatus.Completed, result.ResultText)
        ' Item2 of GetBlobList is the list of blob names found for that ID; the file's own name
        ' must no longer be among them.
        Assert.DoesNotContain(upload.FileRefID.ToString, storage.GetBlobList(upload.FileRefID.ToString).Item2)
        Assert.True(RENNONOR.DataLayer.FileRef.Get(upload.FileRefID).IsEmpty)
    End Sub

    <Fact>
    Public Sub EmailHelper_ARecipientWithNoAddress_IsTheSendsError()
        Dim email As New EmailHelper With {.Subject = "No address", .Body = "-"}
        ' With a null address but a display name, Send returns a critical error naming the
        ' recipient in single quotes.
        email.AddRecipient(Nothing, "A Client")
        Dim result = email.Send()
        Assert.True(result.IsCriticalError)
        Assert.Contains("'A Client'", result.CriticalErrorMessage)
    End Sub

End Class
