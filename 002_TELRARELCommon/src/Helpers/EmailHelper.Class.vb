Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MimeKit
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Helpers
    ''' <summary>
    ''' The mail server a job writes through when it names no other (the main email server).
    ''' </summary>
    Public Enum AppID
        System_Admin = Enums.RemoteServer.MainEmail
    End Enum

    ''' <summary>
    ''' Mail priorities as Send takes them (1 high, 2 normal, 3 low).
    ''' </summary>
    Public Module MailMessages
        Public Enum Priority
            High = 1
            Normal = 2
            Low = 3
        End Enum
    End Module

    ''' <summary>
    ''' Builds one email and sends it through the SMTP server of a RemoteServer record (SERVERNAME,
    ''' PORT, USERNAME, LOGINPASSWORD; the main email server when none is given). USERNAME is also
    ''' the sender address. Send never throws: a failure comes back as a critical error.
    ''' </summary>
    Public Class EmailHelper

#Region "Properties"

        Public Property Subject As String
        Public Property Body As String

        Private ReadOnly _remoteServerID As Integer
        Private ReadOnly _fromDisplayName As String
        Private ReadOnly _recipients As New List(Of MailboxAddress)
        Private ReadOnly _ccRecipients As New List(Of MailboxAddress)
        Private ReadOnly _replyToRecipients As New List(Of MailboxAddress)
        Private ReadOnly _attachments As New List(Of EmailAttachment)
        ''' <summary>The display names of recipients added with no address; Send reports them.</summary>
        Private ReadOnly _missingAddresses As New List(Of String)

#End Region

#Region "Constructors"

        Public Sub New(Optional remoteServerID As Integer? = Nothing, Optional fromDisplayName As String = Nothing)
            _remoteServerID = If(remoteServerID, CInt(Enums.RemoteServer.MainEmail))
            _fromDisplayName = fromDisplayName
        End Sub

#End Region

#Region "Public Methods"

        Public Sub AddRecipient(emailAddress As String, Optional displayName As String = Nothing)
            If IsMissing(emailAddress, displayName) Then Return
            _recipients.Add(New MailboxAddress(If(displayName, ""), emailAddress))
        End Sub

        Public Sub AddCCRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' No address, no copy: only a missing recipient fails the send.
            If String.IsNullOrWhiteSpace(emailAddress) Then Return
            _ccRecipients.Add(New MailboxAddress(If(displayName, ""), emailAddress))
        End Sub

        Public Sub AddReplyToRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' No address, no copy: only a missing recipient fails the send.
            If String.IsNullOrWhiteSpace(emailAddress) Then Return
            _replyToRecipients.Add(New MailboxAddress(If(displayName, ""), emailAddress))
        End Sub

        Public Sub AddAttachment(fileName As String, content As Byte())
            _attachments.Add(New EmailAttachment With {.FileName = fileName, .Content = content})
        End Sub

        ''' <summary>
        ''' Renders the report as a PDF and attaches it; a rendering failure is returned, not thrown.
        ''' </summary>
        Public Function AttachPDFReport(report As IReport) As JobHelperResult
            Try
                Dim attachment As New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF)
                AddAttachment(attachment.FileName, attachment.ByteData)
                Return New JobHelperResult()
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while attaching the report")
            End Try
        End Function

        ''' <summary>
        ''' Sends the email (Body as HTML unless isHtml is False) with the attachments added so far
        ''' and any given here.
        ''' </summary>
        Public Function Send(Optional isHtml As Boolean = True, Optional attachments As IEnumerable(Of EmailAttachment) = Nothing, Optional priority As Integer = MailMessages.Priority.Normal) As EmailHelperResult
            Const errorPrefix As String = "An error occurred while sending the email"
            If _missingAddresses.Count > 0 Then
                Return New EmailHelperResult($"The email address of '{String.Join("', '", _missingAddresses)}' is missing", Nothing, False, Nothing, errorPrefix)
            End If
            If _recipients.Count = 0 Then
                Return New EmailHelperResult("The email has no recipient", Nothing, False, Nothing, errorPrefix)
            End If

            Dim server = RENNONOR.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
            If Not server.Success OrElse Not server.IsSingleRow Then
                Return New EmailHelperResult(server, server.Success, False, errorPrefix)
            End If
            Dim row As DataRow = server.Data.Rows(0)
            Dim host As String = row.Field(Of String)(RemoteServer.Fields.SERVERNAME)
            Dim port As Integer = If(row.Field(Of Integer?)(RemoteServer.Fields.PORT), 25)
            Dim userName As String = row.Field(Of String)(RemoteServer.Fields.USERNAME)
            Dim password As String = row.Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)

            Try
                Dim message As New MimeMessage()
                message.From.Add(New MailboxAddress(If(_fromDisplayName, RENNONOR.AppDisplayName), userName))
                message.To.AddRange(_recipients)
                message.Cc.AddRange(_ccRecipients)
                message.ReplyTo.AddRange(_replyToRecipients)
                message.Subject = If(Subject, "")
                message.Priority = If(priority = MailMessages.Priority.High, MessagePriority.Urgent, If(priority = MailMessages.Priority.Low, MessagePriority.NonUrgent, MessagePriority.Normal))

                Dim builder As New BodyBuilder()
                If isHtml Then builder.HtmlBody = Body Else builder.TextBody = Body
                For Each attachment In _attachments.Concat(If(attachments, Enumerable.Empty(Of EmailAttachment)))
                    builder.Attachments.Add(attachment.FileName, attachment.Content)
                Next
                message.Body = builder.ToMessageBody()

                RENNONOR.ShowEmailHourGlass?.Invoke()
                Using client As New SmtpClient()
                    client.Connect(host, port, SecureSocketOptions.Auto)
                    If Not String.IsNullOrEmpty(password) Then client.Authenticate(userName, password)
                    client.Send(message)
                    client.Disconnect(True)
                End Using
            Catch ex As Exception
                Return New EmailHelperResult(ex.Message, Nothing, False, Nothing, errorPrefix)
            Finally
                RENNONOR.HideEmailHourGlass?.Invoke()
            End Try

            Return New EmailHelperResult()
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' True, and the recipient noted for Send to report, when the address is empty.
        ''' </summary>
        Private Function IsMissing(emailAddress As String, displayName As String) As Boolean
            If Not String.IsNullOrWhiteSpace(emailAddress) Then Return False
            _missingAddresses.Add(If(displayName, ""))
            Return True
        End Function

#End Region

    End Class
End Namespace
