' Emails administrators about the website's current online or offline state and who last changed
' it, then marks the notification as done in config. Execute reads the offline flag from the first
' config row and builds one line per action kind from the website action list. It then logs the
' subject and message, sends the email, and updates config only after a successful send.
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Jobs
	Public Class WebsiteActionNotification
		Inherits BaseJob

		Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)
		End Sub

		Public Overrides Function Execute() As JobExecutionResult

			' Gets the Config table to look for Website state
			Dim configCacheItem = DataLayer.Config.Get(Nothing)
			If Not configCacheItem.Success Then Return JobCriticalError(configCacheItem, False, False, Nothing)
			Dim isWebsiteOffline = configCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Config.Fields.ISWEBSITEOFFLINE)

			Dim websiteActionCacheItem = DataLayer.WebsiteAction.Get()
			If Not websiteActionCacheItem.Success Then Return JobCriticalError(websiteActionCacheItem, False, False, Nothing)
			' An empty action list is reported as a critical error.
			If websiteActionCacheItem.IsEmpty Then Return JobCriticalError(websiteActionCacheItem, False, True, Nothing)

			Dim offlineInfo As String = String.Empty
			Dim onlineInfo As String = String.Empty
			' Later rows overwrite earlier ones, so each text holds the last offline row and the
			' last online row in the order returned.
			For Each row As DataRow In websiteActionCacheItem.Data.Rows
				If row.Field(Of Boolean)(DAL.Silos.WebsiteAction.Fields.ISWEBSITEOFFLINE) Then
					offlineInfo = $"Website offline {row.Field(Of Date?)(DAL.Silos.WebsiteAction.Fields.ADDEDDATETIME):ddd dd MMM yyyy HH:mm:ss} by {row.Field(Of String)(DAL.Silos.WebsiteAction.Fields.ADDEDBYUSERDISPLAYNAME)}"
				Else
					onlineInfo = $"Website online {row.Field(Of Date?)(DAL.Silos.WebsiteAction.Fields.ADDEDDATETIME):ddd dd MMM yyyy HH:mm:ss} by {row.Field(Of String)(DAL.Silos.WebsiteAction.Fields.ADDEDBYUSERDISPLAYNAME)}"
				End If
			Next

			' Example: an offline flag of True gives "<app> Website Offline - SERVER\DATABASE",
			' using the current connection's server and database.
			Dim subject = $"{AppDisplayName} Website {If(isWebsiteOffline, "Offline", "Online")} - {DataLayer.DBConnection.AppDbCredentials.Server}\{DataLayer.DBConnection.AppDbCredentials.Database}"
			' The online line is appended after a line break only when one exists; with no offline
			' row, the message begins with that line break.
			Dim message = offlineInfo & If(onlineInfo.Length > 0, vbCrLf & onlineInfo, "")
			AddInfo(subject, True, False)
			AddInfo(message, True, False)

			Dim mailHelper As New EmailHelper(AppID.System_Admin, Nothing) With {
				.Subject = subject,
				.Body = subject & vbCrLf & vbCrLf & message
			}
			mailHelper.AddRecipient(AlertEmailAddress, Nothing)
			Dim result = mailHelper.Send(True, Nothing, 2)
			' A failed send is logged but not fatal, and it leaves the config notification flag
			' unchanged.
			If result.IsCriticalError Then
				AddError(result.CriticalErrorMessage)
			Else
				AddInfo("Email Sent", True, False)

				' Update Config table so we don't send any more notifications
				Dim spResult = DataLayer.Config_IsWebsiteActionNotification.Execute(False)
				If Not spResult.Success Then Return JobCriticalError(spResult, Nothing)
			End If

			Return JobCompletionResult
		End Function

	End Class
End Namespace
