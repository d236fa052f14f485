' Sends one HTML notification email per user who queued client exports, listing each of that
' user's clients with its export status. The notification list is read once, reduced to distinct
' values of the READYTOSENDTOCCHBYUID column, and each user's rows are filtered back out of the
' same table to build the message. After a send without a critical error, that user's rows are
' marked through the notification-sent procedure. User, success and failure counters are filled by
' Execute and reported by Finalise.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class CCHClientExportNotification
    Inherits BaseJob
    Private _userCount As Integer = 0
    Private _successCount As Integer = 0
    Private _failureCount As Integer = 0
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Dim readyResult As CacheItem = DataLayer.CCHClientExportLog_EmailNotificationList.Get
        If readyResult.Success = False Then Return [Error](readyResult, False, False, Nothing)

        ' Each distinct user id yields exactly one email, however many client rows that user has.
        Dim readyToSendToCCHByUids As List(Of Integer) = GeneralHelpers.DistinctValues(Of Integer)(readyResult.Data, CCHClientExportLog_EmailNotificationList.Fields.READYTOSENDTOCCHBYUID)

        _userCount = readyToSendToCCHByUids.Count

        For Each readyToSendToCCHByUid As Integer In readyToSendToCCHByUids

            Dim bodyList As New List(Of String)()
            ' The filter cannot return an empty table, because every id came from this same data,
            ' so reading Rows(0) below is always valid.
            Dim filteredTable As DataTable = GeneralHelpers.Filter(readyResult.Data, CCHClientExportLog_EmailNotificationList.Fields.READYTOSENDTOCCHBYUID, readyToSendToCCHByUid)
            ' Address and name are taken from the first row only, which relies on all rows for one
            ' user sharing the same recipient.
            Dim emailAddress As String = filteredTable.Rows(0).Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.EXPORTRECIPENTEMAILADDRESS)
            Dim recipientName As String = filteredTable.Rows(0).Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.EXPORTRECIPIENTNAME)
            ' Only rows whose status id equals 1 are counted for the "exported" figure in the
            ' subject.
            Dim clientExportSuccessCount As Integer = GeneralHelpers.Filter(filteredTable, CCHClientExportLog_EmailNotificationList.Fields.CLIENTEXPORTSTATUSID, 1).Rows.Count
            ' These are declared outside the row loop and reassigned on every row, so no value
            ' carries over between rows.
            Dim htmlErrorMessage As String
            Dim clientRef As String
            Dim clientName As String
            Dim clientExportStatusName As String
            AddInfo($"Sending Client Export notification email to {recipientName} ({emailAddress}) ...", False, False)
            For Each result As DataRow In filteredTable.Rows()
                htmlErrorMessage = result.Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.HTMLERRORMESSAGE)
                clientRef = result.Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.CLIENTREF)
                clientName = result.Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.CLIENTNAME)
                clientExportStatusName = result.Field(Of String)(CCHClientExportLog_EmailNotificationList.Fields.CLIENTEXPORTSTATUSNAME)
                AddInfo($"* {clientName} ({clientRef})", False, False)
                bodyList.Add($"<li><b>{clientName} ({clientRef}) - {clientExportStatusName}</b></li>")
                ' When a row has an HTML error message, it is appended raw right after that
                ' client's list item, inside the same list.
                If htmlErrorMessage IsNot Nothing Then
                    bodyList.Add(htmlErrorMessage)
                    AddInfo("", True, False)
                End If
            Next

            ' Example: a user with 3 rows, 2 of them with status 1, gets the subject "Client
            ' Export - 2 of 3 Client(s) exported to CCH".
            Dim subject As String = $"Client Export - {clientExportSuccessCount} of {filteredTable.Rows.Count} Client(s) exported to CCH"
            Dim body As String = $"<b>{subject}</b><br><p>The following Client(s) were processed:</p><ul>"
            body += String.Join("", bodyList)
            body += $"</ul>"
            Dim createEmailHelper As New EmailHelper(Nothing, Nothing) With {.Subject = subject, .Body = body}
            createEmailHelper.AddRecipient(emailAddress, recipientName)

            Dim emailResult As Structures.JobHelperResult = createEmailHelper.Send(
                                                             True,
                                                             Nothing,
                                                             MailMessages.Priority.Normal
                                                         )
            ' A send that fails critically is counted and logged but not marked as sent, and the
            ' loop continues with the next user.
            If emailResult.IsCriticalError Then
                AddError(emailResult.CriticalErrorMessage)
                _failureCount += 1
            Else

                Dim emailSentResult As ProcResult = DataLayer.CCHClientExportLog_NotificationEmailSent.Execute(
                                                        readyToSendToCCHByUid
                                                    )
                ' Failing to mark the rows as notified stops the whole job, even after the email
                ' itself went out.
                If Not emailSentResult.Success Then Return [Error](emailSentResult, Nothing)

                _successCount += 1
            End If
        Next
        Return JobCompletionResult
    End Function

    Friend Overrides Sub Finalise()

        AddSummary($"{_userCount} user(s) pending Client Export notification email(s)")

        ' Sent and failed counts appear only when at least one user was pending.
        If _userCount > 0 Then
            AddSummary($"{_successCount} notification email(s) sent")
        End If

        If _userCount > 0 Then
            AddSummary($"{_failureCount} notification email(s) failed to send")
        End If
    End Sub
End Class
End Namespace
