' Emails each user who queued tax-return exports with an HTML list of those returns and their CCH
' export status. The notification list is read once and split by distinct values of the
' READYTOSENDTOCCHBYUID column, and each user's rows are filtered back out of the same table. The
' subject counts rows whose status id is 12 or 11 against that user's total rows. After a send
' without a critical error, the user's rows are marked through the notification-sent procedure.
' Finalise reports how many users were pending and how many emails succeeded or failed.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class CCHTaxReturnExportNotification
    Inherits BaseJob
    Private _userCount As Integer = 0
    Private _successCount As Integer = 0
    Private _failureCount As Integer = 0
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Dim readyResult As CacheItem = DataLayer.CCHTaxReturnExportLog_EmailNotificationList.Get
        If readyResult.Success = False Then Return [Error](readyResult, False, False, Nothing)

        ' Only one email is sent per distinct user id, covering all of that user's rows.
        Dim readyToSendToCCHByUids As List(Of Integer) = GeneralHelpers.DistinctValues(Of Integer)(readyResult.Data, CCHTaxReturnExportLog_EmailNotificationList.Fields.READYTOSENDTOCCHBYUID)

        _userCount = readyToSendToCCHByUids.Count

        For Each readyToSendToCCHByUid As Integer In readyToSendToCCHByUids

            Dim bodyList As New List(Of String)()
            ' The filtered table always has at least one row, because each id was taken from this
            ' data, so Rows(0) is safe to read.
            Dim filteredTable As DataTable = GeneralHelpers.Filter(readyResult.Data, CCHTaxReturnExportLog_EmailNotificationList.Fields.READYTOSENDTOCCHBYUID, readyToSendToCCHByUid)
            ' Recipient details come from the first row, which assumes every row for the user
            ' names the same recipient.
            Dim emailAddress As String = filteredTable.Rows(0).Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.EXPORTRECIPENTEMAILADDRESS)
            Dim recipientName As String = filteredTable.Rows(0).Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.EXPORTRECIPIENTNAME)
            Dim taxReturnCount As Integer = 0
            ' The exported figure adds the counts for the two status ids, 12 and 11, so a row with
            ' either value counts once.
            taxReturnCount += GeneralHelpers.Filter(filteredTable, CCHTaxReturnExportLog_EmailNotificationList.Fields.CCHEXPORTSTATUSID, 12).Rows.Count
            taxReturnCount += GeneralHelpers.Filter(filteredTable, CCHTaxReturnExportLog_EmailNotificationList.Fields.CCHEXPORTSTATUSID, 11).Rows.Count
            Dim htmlErrorMessage As String
            Dim cchReturnId As String
            Dim clientRef As String
            Dim clientName As String
            Dim cchExportStatusName As String
            AddInfo($"Sending Tax Return Export notification email to {recipientName} ({emailAddress}) ...", False, True)
            For Each result As DataRow In filteredTable.Rows()
                cchReturnId = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.CCHRETURNID)
                htmlErrorMessage = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.HTMLERRORMESSAGE)
                ' When there is no error message, the warning message is shown instead, and a row
                ' with neither gets no extra text.
                If htmlErrorMessage Is Nothing Then htmlErrorMessage = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.HTMLWARNINGMESSAGE)
                clientRef = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.CLIENTREF)
                clientName = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.CLIENTNAME)
                cchExportStatusName = result.Field(Of String)(CCHTaxReturnExportLog_EmailNotificationList.Fields.CCHEXPORTSTATUSNAME)
                AddInfo($"* {clientName} ({cchReturnId})", False, False)
                bodyList.Add($"<li><b>TDO Submission for {clientName} with CCH Return ID '{cchReturnId}' - {cchExportStatusName}</b></li>")

                If htmlErrorMessage IsNot Nothing Then
                    bodyList.Add(htmlErrorMessage)
                    AddInfo("", True, False)
                End If

            Next
            ' Example: 4 rows for one user, 1 with status 12 and 2 with status 11, gives "TDO
            ' Submission Export - 3 of 4 TDO Submission(s) exported to CCH".
            Dim subject As String = $"TDO Submission Export - {taxReturnCount} of {filteredTable.Rows.Count} TDO Submission(s) exported to CCH"
            ' Unlike the client notification, this body is wrapped in a full HTML document.
            Dim body As String = $"<!DOCTYPE html><html><body><b>{subject}</b><br><p>The following TDO Submission(s) were processed:</p><ul>"
            body += If(bodyList.Count > 0, String.Join("", bodyList), "")
            body += $"</ul></body></html>"

            Dim createEmailHelper As New EmailHelper(Nothing, Nothing) With {.Subject = subject, .Body = body}
            createEmailHelper.AddRecipient(emailAddress, recipientName)

            Dim emailResult As Structures.JobHelperResult = createEmailHelper.Send(
                                                             True,
                                                             Nothing,
                                                             MailMessages.Priority.Normal
                                                         )
            ' A critical send failure is counted but the rows are not marked as notified, and
            ' processing moves on to the next user.
            If emailResult.IsCriticalError Then
                AddError(emailResult.CriticalErrorMessage)
                _failureCount += 1
            Else

                Dim emailSentResult As ProcResult = DataLayer.CCHTaxReturnExportLog_NotificationEmailSent.Execute(
                                                        readyToSendToCCHByUid
                                                    )
                ' A failure to mark the rows stops the job, even though this user's email was
                ' already sent.
                If Not emailSentResult.Success Then Return [Error](emailSentResult, Nothing)

                _successCount += 1
            End If
        Next
        Return JobCompletionResult
    End Function

    Friend Overrides Sub Finalise()

        AddSummary($"{_userCount} user(s) pending Tax Return Export notification email(s)")

        ' The sent and failed lines are added only when some user was pending.
        If _userCount > 0 Then
            AddSummary($"{_successCount} notification email(s) sent")
        End If

        If _userCount > 0 Then
            AddSummary($"{_failureCount} notification email(s) failed to send")
        End If
    End Sub
End Class
End Namespace
