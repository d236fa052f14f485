' Turns a pending SQL timeout alert record into an admin email with a PDF, and an SMS-style email
' when an SMS address is configured. Execute reads the single alert row and the single config row.
' On Azure it checks whether the database is at its elevated level and elevates it when the alert
' asks for that. It then stores the subject and Azure-level text in instance fields. SendEmail and
' SendSMSEmail only read those fields, so they must run after Execute fills them. An empty alert
' result ends the job without sending anything.
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Jobs
	Public Class SQLTimeoutAlert
		Inherits BaseJob

		''' <summary>
		''' Subject line shared by both emails and the PDF: the database name, an optional "
		''' (Elevated)" suffix, then the alert text.
		''' </summary>
		Private _timeoutAlertFullText As String
		''' <summary>
		''' Stays Nothing when the database is not on Azure, which makes both send methods leave out
		''' the level line.
		''' </summary>
		Private _azureLevelText As String = Nothing
		''' <summary>
		''' Left at its default when not on Azure; its R, G and B are then zero, so the HTML colour
		''' comes out as #000000.
		''' </summary>
		Private _azureLevelTextColour As Drawing.Color
		Private _alertEmailAddress As String
		''' <summary>
		''' When Nothing, the SMS email is skipped.
		''' </summary>
		Private _smsAlertEmailAddress As String

		Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)
		End Sub

		Public Overrides Function Execute() As JobExecutionResult

			Dim actualDbName As String = _toAppDbService.DBConnection.AppDbCredentials.Database
			Dim defaultAzureLevelName As String = Nothing
			Dim elevatedAzureLevelName As String = Nothing
			Dim azureLevelElevatedDateTime As DateTime?
			Dim helper As New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, Nothing, Nothing)
			Dim result As JobHelperResult
			' Remains False when not on Azure, so only the alert row's own flag can then mark the
			' subject as elevated.
			Dim azureLevelIsElevated As Boolean

			Dim alertCacheItem = DataLayer.ErrorLog_SQLTimeoutAlertText.Get()
			If Not alertCacheItem.Success Then Return JobCriticalError(alertCacheItem, False, False, Nothing)
			If alertCacheItem.IsEmpty Then Return JobCompletionResult 'nothing to do
			' More than one alert row is treated as a critical error rather than picking one.
			If Not alertCacheItem.IsSingleRow Then Return JobCriticalError(alertCacheItem, True, False, Nothing)

			' Process timeout info
			Dim dataRow = alertCacheItem.Data.Rows(0)
			Dim fullText = dataRow.Field(Of String)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.TIMEOUTALERTTEXT)
			Dim fromDateTime = dataRow.Field(Of DateTime)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.FROMDATETIME)
			Dim toDateTime = dataRow.Field(Of DateTime)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.TODATETIME)
			Dim isAlert = dataRow.Field(Of Boolean)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.ISALERT)
			Dim isElevate = dataRow.Field(Of Boolean)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.ISELEVATE)
			' The alert text is logged even when the row is not flagged as an alert and nothing
			' gets emailed.
			AddInfo(fullText, True, False)

			Dim configCacheItem = DataLayer.Config.Get(Nothing)
			If Not configCacheItem.Success Then Return JobCriticalError(configCacheItem.ExtendedErrorMessage, Nothing, Nothing)
			If Not configCacheItem.IsSingleRow Then Return JobCriticalError(configCacheItem.SingleRowDataErrorMessage, Nothing, Nothing)
			' Nullable: Nothing means no elevation time is recorded.
			azureLevelElevatedDateTime = configCacheItem.Data.Rows(0).Field(Of DateTime?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)
			_alertEmailAddress = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ALERTEMAILADDRESS)
			_smsAlertEmailAddress = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SMSALERTEMAILADDRESS)

			If DataLayer.IsAzure Then
				defaultAzureLevelName = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.DEFAULTAZURELEVELNAME)
				' Both level names are required on Azure; either one missing stops the job before
				' any level change or email.
				If defaultAzureLevelName Is Nothing Then Return JobCriticalError("Default Azure Level has not been specified", Nothing, Nothing)

				elevatedAzureLevelName = configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ELEVATEDAZURELEVELNAME)
				If elevatedAzureLevelName Is Nothing Then Return JobCriticalError("Elevated Azure Level has not been specified", Nothing, Nothing)

				result = helper.GetCurrentAzureLevel()
				If result.IsCriticalError Then Return JobCriticalError(result, Nothing)
				' Elevation is judged by an exact string match of the current level name against
				' the configured elevated name.
				azureLevelIsElevated = (result.Information = elevatedAzureLevelName)
				' When an elevation time is recorded but the current level is not the elevated
				' one, the job calls Config_AzureLevelElevatedDateTime with False before going on.
				If azureLevelElevatedDateTime IsNot Nothing AndAlso Not azureLevelIsElevated Then
					Dim spResult = _toAppDbService.Config_AzureLevelElevatedDateTime.Execute(False)
					If Not spResult.Success Then Return JobCriticalError(spResult, Nothing)
				End If
			End If

			If isAlert Then
				' Example: database Sales with isElevate True gives "Sales (Elevated): " followed
				' by the alert text; the suffix also appears when the level was already elevated.
				_timeoutAlertFullText = $"{actualDbName}{If(isElevate OrElse azureLevelIsElevated, " (Elevated)", "")}: {fullText}"
				If DataLayer.IsAzure Then
					If isElevate AndAlso Not azureLevelIsElevated Then
						' Elevates only when asked and not already elevated; a failure is logged
						' as an error, but the alert still goes out.
						result = helper.SetAzureLevel(elevatedAzureLevelName, AddressOf AddInfo, True, True)
						If result.IsCriticalError Then AddError(result.CriticalErrorMessage)

						' Must pull the value out again in order to use it...
						configCacheItem = DataLayer.Config.Get(Nothing)
						If Not configCacheItem.Success Then Return JobCriticalError(configCacheItem.ExtendedErrorMessage, Nothing, Nothing)
						If Not configCacheItem.IsSingleRow Then Return JobCriticalError(configCacheItem.SingleRowDataErrorMessage, Nothing, Nothing)
						' The timestamp shown in the level text comes from this re-read; if the
						' level change failed, it keeps the value read earlier.
						azureLevelElevatedDateTime = configCacheItem.Data.Rows(0).Field(Of DateTime?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)
					End If
					If isElevate OrElse azureLevelIsElevated Then
						' The red elevated wording is used when the alert requested elevation or
						' the level already was elevated, even if SetAzureLevel failed.
						_azureLevelText = $"Azure level was elevated to {elevatedAzureLevelName} @ {azureLevelElevatedDateTime:ddd dd MMM yyyy HH:mm}"
						_azureLevelTextColour = Drawing.Color.Red
					Else
						_azureLevelText = $"Azure level is currently at the default level {defaultAzureLevelName}"
						_azureLevelTextColour = Drawing.Color.Black
					End If
				End If

				' The main email goes first; its failure ends the job before any SMS is tried.
				result = SendEmail()
				If result.IsCriticalError Then Return JobCriticalError(result, Nothing)

				If _smsAlertEmailAddress IsNot Nothing Then
					result = SendSMSEmail()
					If result.IsCriticalError Then Return JobCriticalError(result, Nothing)
				End If

			End If
			Return JobCompletionResult

		End Function

		Private Function SendSMSEmail() As JobHelperResult

			' Plain-text body holding the subject line, then the level line when present, with no
			' HTML and no attachment.
			Dim sBuilder As New Text.StringBuilder
			sBuilder.AppendLine(_timeoutAlertFullText)
			If _azureLevelText IsNot Nothing Then sBuilder.AppendLine(_azureLevelText)
			Dim mailHelper As New EmailHelper(AppID.System_Admin, Nothing) With {
				.Subject = _timeoutAlertFullText,
				.Body = sBuilder.ToString()
			}
			mailHelper.AddRecipient(_smsAlertEmailAddress, Nothing)
			Return mailHelper.Send(True, Nothing, 2)
		End Function

		Private Function SendEmail() As JobHelperResult
			' Builds an HTML hex colour from the level colour; for example, Red (255, 0, 0) gives
			' #FF0000.
			Dim cHtml = $"#{_azureLevelTextColour.R:X2}{_azureLevelTextColour.G:X2}{_azureLevelTextColour.B:X2}"
			Dim sBuilder As New Text.StringBuilder
			sBuilder.AppendLine(_timeoutAlertFullText)
			If _azureLevelText IsNot Nothing Then sBuilder.AppendLine($"<p><b><font size=""3"" color=""{cHtml}"">{_azureLevelText}</font></b></p>")
			Dim mailHelper As New EmailHelper(AppID.System_Admin, Nothing) With {
				.Subject = _timeoutAlertFullText,
				.Body = sBuilder.ToString()
			}
			' The PDF report receives the same subject, level text and colour; if attaching fails,
			' the email is not sent.
			Dim result = mailHelper.AttachPDFReport(New Reports.SQLTimeoutAlert.Template.Report(_timeoutAlertFullText, _azureLevelText, _azureLevelTextColour))
			If result.IsCriticalError Then Return result
			mailHelper.AddRecipient(_alertEmailAddress, Nothing)
			Return mailHelper.Send(True, Nothing, 2)
		End Function

	End Class
End Namespace
