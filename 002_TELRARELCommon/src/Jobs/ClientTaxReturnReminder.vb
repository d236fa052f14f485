' Emails a reminder to each client who still has a tax questionnaire to complete, then records
' that the reminder was sent. Execute reads the reminder list, pulls each row's fields and passes
' them to SendEmail. SendEmail builds the HTML body and sends it through an EmailHelper bound to
' the row's email remote server. A send failure is logged and the row is skipped without recording
' a sent time. A failure to record the sent time ends the whole job.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace Jobs
	Public Class ClientTaxReturnReminder
		Inherits BaseJob

#Region " Class Level Declarations "

#End Region

#Region " Constructors "
		Public Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)

		End Sub
#End Region

#Region " Methods "
		Public Overrides Function Execute() As Models.JobExecutionResult
			Dim saveResult As ProcResult

			' 1) Get Data
			' ----------------------------------
			Dim cacheItem = RENNONOR.DataLayer.Client_TaxReturnReminderList.Get()
			If Not cacheItem.Success Then Return ExecuteFailure(cacheItem)

			' 2) Process Data
			' ---------------
			For Each row As DataRow In cacheItem.Data.Rows
				' Nullable because a client's remote server may be unset; SendEmail turns that
				' into an error result for this row instead of throwing.
				Dim emailRemoteServerID As Integer? = row.Field(Of Integer?)(DAL.Silos.Client_TaxReturnReminderList.Fields.EMAILREMOTESERVERID)
				Dim clientID As Integer = row.Field(Of Integer)(DAL.Silos.Client_TaxReturnReminderList.Fields.CLIENTID)
				Dim firstName As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.FIRSTNAME)
				Dim clientName As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.CLIENTNAME)
				Dim emailAddress As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.EMAILADDRESS)
				Dim workFlowTypeName As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.WORKFLOWTYPENAME)
				Dim companyName As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.COMPANYNAME)
				Dim officePhoneNo As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.OFFICEPHONENO)
				Dim replyTodisplayName As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.REPLYTODISPLAYNAME)
				Dim replyToEmailAddress As String = row.Field(Of String)(DAL.Silos.Client_TaxReturnReminderList.Fields.REPLYTOEMAILADDRESS)
				Dim isEUSTServiceLine As Boolean = row.Field(Of Boolean)(DAL.Silos.Client_TaxReturnReminderList.Fields.ISEUSTSERVICELINE)

				AddInfo($"Emailing Reminder - {clientName} ...", False)
				Dim hr As JobHelperResult = SendEmail(emailRemoteServerID:=emailRemoteServerID,
													  firstName:=firstName,
													  emailAddress:=emailAddress,
													  clientName:=clientName,
													  workflowTypeName:=workFlowTypeName,
													  isEUSTServiceLine:=isEUSTServiceLine,
													  companyName:=companyName,
													  officePhoneNo:=officePhoneNo,
													  replyTodisplayName:=replyTodisplayName,
													  replyToEmailAddress:=replyToEmailAddress)

				' Only a critical error skips the sent-time save, and the job carries on with the
				' next client.
				If hr.IsCriticalError Then
					AddError(hr.CriticalErrorMessage)
					Continue For
				End If

				' Runs only after a successful send, so a sent time is never stamped for an email
				' that failed.
				saveResult = RENNONOR.DataLayer.Client_TaxReturnReminderSentDateTime.Save(clientID)
				If Not saveResult.Success Then Return ExecuteFailure(saveResult)
			Next

			Return JobCompletionResult()
		End Function
#End Region

#Region " Helpers "
		Private Function SendEmail(emailRemoteServerID As Integer?,
								   firstName As String,
								   emailAddress As String,
								   clientName As String,
								   workflowTypeName As String,
								   isEUSTServiceLine As Boolean,
								   companyName As String,
								   officePhoneNo As String,
								   replyTodisplayName As String,
								   replyToEmailAddress As String) As JobHelperResult
			' Returning a result instead of throwing lets Execute log the problem against this
			' client and move on.
			If Not emailRemoteServerID.HasValue Then Return New JobHelperResult($"An error occurred while emailing '{clientName}': The Email Remote Server for this Client Remote Server has not been defined")

			' Mail
			Dim baseURL As String = $"{Helpers.WebHelper.BaseAddress}?WT={System.Web.HttpUtility.UrlEncode(workflowTypeName)}"

			Dim html = New Text.StringBuilder
			html.Append($"<p>Dear {firstName},</p>")
			html.Append("<p>This update is to let you know we are waiting for you to complete your tax questionnaire.</p>")
			' The link carries the workflow type URL-encoded in the WT query value; for example,
			' 'Tax Return' becomes WT=Tax+Return.
			html.Append($"<p>You can log in and complete your tax questionnaire here: <a href=""{baseURL}"">{baseURL}</a></p>")
			html.Append("<p>If you need any help, please reply to this email.</p>")
			html.Append("<p>Thanks,</p>")
			' When there is a reply-to display name, the signature uses it alongside the company;
			' otherwise the signature is just the company name.
			If replyTodisplayName IsNot Nothing Then
				html.Append($"<p>{replyTodisplayName} | {companyName}</p>")
			Else
				html.Append($"<p>{companyName}</p>")
			End If
			html.Append("<p>")
			html.Append($"<div>Web >> <a>https://www.{companyName.ToLower.Replace(" ", "")}.com</a></div>")
			If replyToEmailAddress IsNot Nothing Then
				html.Append($"<div>Email >> {replyToEmailAddress}</div>")
			End If
			' EUST service-line clients get the office phone number; every other client gets the
			' two fixed contact and review links instead.
			If isEUSTServiceLine Then
				html.Append($"<div>Phone >> Tel: {officePhoneNo}</div>")
			Else
				html.Append("<div>Contact >> <a>https://www.northwindfiling.example/contact</a></div>")
				html.Append("<div>Reviews >> <a>https://www.northwindfiling.example/northwind-filing-reviews/</a></div>")
			End If
			html.Append("<p>")

			' The row's remote server ID goes to the helper. The reply-to is set from the row's
			' display name and address so client replies reach them.
			Dim mailHelper As New Helpers.EmailHelper(emailRemoteServerID,
													  Nothing) _
			With {
				.Subject = $"{companyName} - Incomplete Tax Questionnaire",
				.Body = html.ToString()
			}
			mailHelper.AddReplyToRecipient(replyToEmailAddress, replyTodisplayName)
			mailHelper.AddRecipient(emailAddress, clientName)

			' The send result is returned unchanged for Execute to check.
			Dim hr As JobHelperResult = mailHelper.Send()
			Return hr
		End Function
#End Region
	End Class
End Namespace
