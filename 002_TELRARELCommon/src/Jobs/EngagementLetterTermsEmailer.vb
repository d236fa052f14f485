' Emails engagement information and terms of business, with two PDF reports attached, to each
' client whose engagement letter needs them, then marks those letters as sent. Execute validates
' the config row and keeps it in _configCacheItem. SendEmail later reads the CC address from that
' row, so Execute must load it before any email is sent. Each row is checked for its office's
' terms texts, emailed and flagged as sent. The config request flag is cleared only when the run
' logged no errors.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports

Namespace Jobs
	Public Class EngagementLetterTermsEmailer
		Inherits BaseJob

#Region " Class Level Declarations "
		''' <summary>
		''' Holds the single config row; set in Execute and read by SendEmail for the CC address.
		''' </summary>
		Private _configCacheItem As DAL.Framework.CacheItem
#End Region

#Region " Constructors "
		Public Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)

		End Sub
#End Region

#Region " Methods "
		Public Overrides Function Execute() As Models.JobExecutionResult
			Dim saveResult As DAL.Framework.ProcResult

			' 1) Validate Config
			' ------------------
			_configCacheItem = RENNONOR.DataLayer.Config.Get()
			If Not _configCacheItem.Success Then Return ExecuteFailure(_configCacheItem)
			If Not _configCacheItem.IsSingleRow Then Return ExecuteFailure(_configCacheItem, True)
			' A missing terms info text in config stops the job before any row is read.
			If _configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ENGAGEMENTLETTERTERMSINFOTEXT) Is Nothing Then
				Return ExecuteFailure("'Engagement Information Attachment' has not been configured in Engagement Letter & Info")
			End If

			' 2) Get Data
			' -----------
			Dim cacheItem = RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.Get()
			If Not cacheItem.Success Then Return ExecuteFailure(cacheItem)

			' 3) Process Data
			' ---------------
			For Each row As DataRow In cacheItem.Data.Rows
				Dim engagementLetterID As Integer = row.Field(Of Integer)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.ENGAGEMENTLETTERID)
				Dim officeID As Integer = row.Field(Of Integer)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.OFFICEID)
				Dim officeName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.OFFICENAME)
				Dim firstName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.FIRSTNAME)
				Dim clientName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.CLIENTNAME)
				Dim emailAddress As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.EMAILADDRESS)
				Dim workFlowTypeName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.WORKFLOWTYPENAME)
				Dim companyName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.COMPANYNAME)
				Dim officePhoneNo As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.OFFICEPHONENO)
				Dim replyTodisplayName As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.REPLYTODISPLAYNAME)
				Dim replyToEmailAddress As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.REPLYTOEMAILADDRESS)
				Dim engagementLetterTermsText As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.ENGAGEMENTLETTERTERMSTEXT)
				Dim engagementLetterTermsInfoText As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.ENGAGEMENTLETTERTERMSINFOTEXT)
				Dim engagementLetterTermsEmailText As String = row.Field(Of String)(DAL.Silos.EngagementLetter_IsTermsEmailRequired.Fields.ENGAGEMENTLETTERTERMSEMAILTEXT)

				' If any of the office's three texts is missing, the whole job ends rather than
				' just this row. The message lists each missing item; for example, missing terms
				' text and email text give two bulleted lines under the office name.
				If engagementLetterTermsText Is Nothing OrElse engagementLetterTermsInfoText Is Nothing OrElse engagementLetterTermsEmailText Is Nothing Then
					Dim msg As String = $"{officeName} has not been configured for Engagement Letter Terms Emails:"

					If engagementLetterTermsText Is Nothing Then msg &= $"{vbCrLf}* Engagement Letter Terms Text"
					If engagementLetterTermsEmailText Is Nothing Then msg &= $"{vbCrLf}* Terms of Business Email Text"
					If engagementLetterTermsInfoText Is Nothing Then msg &= $"{vbCrLf}* Terms of Business Email Attachment"

					Return ExecuteFailure(msg)
				End If

				AddInfo($"Emailing - {clientName} ...", False)
				Dim hr As Structures.JobHelperResult = SendEmail(officeID:=officeID,
																 firstName:=firstName,
																 emailAddress:=emailAddress,
																 clientName:=clientName,
																 workflowTypeName:=workFlowTypeName,
																 companyName:=companyName,
																 officePhoneNo:=officePhoneNo,
																 replyTodisplayName:=replyTodisplayName,
																 replyToEmailAddress:=replyToEmailAddress,
																 engagementLetterTermsEmailText:=engagementLetterTermsEmailText)
				' A failed email is logged and its letter is not marked as sent; the loop
				' continues with the next letter.
				If hr.IsCriticalError Then
					AddError(hr.CriticalErrorMessage)
					Continue For
				End If

				' A letter is marked only after its email went out.
				saveResult = RENNONOR.DataLayer.EngagementLetter_TermsSent.Execute(engagementLetterID, False)
				If Not saveResult.Success Then Return ExecuteFailure(saveResult)
			Next

			' Any error logged this run, such as a failed email, leaves the config request flag
			' set.
			If Not HasErrors() Then
				' 4) Clear Response Request
				' -------------------------
				saveResult = RENNONOR.DataLayer.Config_IsEngagementLetterTermsEmailRequired.Execute(False)
				If Not saveResult.Success Then Return ExecuteFailure(saveResult)
			End If

			Return JobCompletionResult()
		End Function
#End Region

#Region " Helpers "
		Private Function SendEmail(officeID As Integer,
								   firstName As String,
								   emailAddress As String,
								   clientName As String,
								   workflowTypeName As String,
								   companyName As String,
								   officePhoneNo As String,
								   replyTodisplayName As String,
								   replyToEmailAddress As String,
								   engagementLetterTermsEmailText As String) As Structures.JobHelperResult
			' Mail
			Dim baseURL As String = $"{Helpers.WebHelper.BaseAddress}?WT={System.Web.HttpUtility.UrlEncode(workflowTypeName)}"

			Dim html = New Text.StringBuilder
			html.Append($"<p>Dear {firstName},</p>")
			' The office's email text is inserted into a paragraph as it stands.
			html.Append($"<p>{engagementLetterTermsEmailText}</p>")
			html.Append("<p>Kind regards,</p>")
			If replyTodisplayName IsNot Nothing Then
				html.Append($"<p>{replyTodisplayName} | {companyName}</p>")
			Else
				html.Append($"<p>{companyName}</p>")
			End If
			html.Append("<p>")
			' The web address is built from the company name, lowercased with spaces removed.
			html.Append($"<div>Web >> <a>https://www.{companyName.ToLower.Replace(" ", "")}.com</a></div>")
			If replyToEmailAddress IsNot Nothing Then
				html.Append($"<div>Email >> {replyToEmailAddress}</div>")
			End If
			' Unlike the reminder email, this one always includes the office phone number.
			html.Append($"<div>Phone >> Tel: {officePhoneNo}</div>")
			html.Append("<p>")

			Dim mailHelper As New Helpers.EmailHelper(6,
													  Nothing) _
			With {
				.Subject = $"{companyName} Engagement Information and Terms of Business",
				.Body = html.ToString()
			}
			mailHelper.AddReplyToRecipient(replyToEmailAddress, replyTodisplayName)
			mailHelper.AddRecipient(emailAddress, clientName)
			' Every email is copied to the engagement letter CC address held in the config row
			' loaded by Execute.
			mailHelper.AddCCRecipient(_configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ENGAGEMENTLETTERCCEMAILADDRESS))

			Dim hr As JobHelperResult
			' The terms info report is attached first, then the office's business terms report. A
			' critical error from either returns at once, and nothing is sent.
			Dim termsInfoReport As New EngagementLetterTermsInfo.Custom.Report()
			hr = mailHelper.AttachPDFReport(termsInfoReport)
			If hr.IsCriticalError Then Return hr

			Dim termsReport As New EngagementLetterBusinessTerms.Custom.Report(officeID)
			hr = mailHelper.AttachPDFReport(termsReport)
			If hr.IsCriticalError Then Return hr

			hr = mailHelper.Send()
			If hr.IsCriticalError Then Return hr

			Return hr
		End Function
#End Region

#Region " Event Handlers "

#End Region

	End Class
End Namespace
