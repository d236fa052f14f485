' Renders a data submission PDF for each tax return that needs one, uploads it to the client's
' files and links it to the tax return. Execute expires all cached data and reads the required
' list. For each row it saves the report to a temp folder, uploads it, deletes the local copy and
' saves the link. Afterwards it clears the config request whether or not some rows failed.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace Jobs
	Public Class DataSubmissionReportGenerator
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
			Dim errorMessage As String = "An error occurred while rendering the report"

			Dim saveResult As DAL.Framework.ProcResult

			' 1) Clear Existing Cache
			' -----------------------
			RENNONOR.DataLayer.ExpireAllCache()

			' 2) Get Data
			' -----------
			Dim cacheItem = RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.Get()
			If Not cacheItem.Success Then Return ExecuteFailure(cacheItem)

			' 3) Process Data
			' ---------------
			For Each row As DataRow In cacheItem.Data.Rows
				Dim clientID As Integer = row.Field(Of Integer)(DAL.Silos.TaxReturn_DataSubmissionReportRequired.Fields.CLIENTID)
				Dim taxReturnID As Integer = row.Field(Of Integer)(DAL.Silos.TaxReturn_DataSubmissionReportRequired.Fields.TAXRETURNID)
				Dim taxReturnFullName As String = row.Field(Of String)(DAL.Silos.TaxReturn_DataSubmissionReportRequired.Fields.TAXRETURNFULLNAME)

				AddInfo($"Generating Data Submission Report - {taxReturnFullName} ...", False)

				' Files are staged in a 'Data Submission' folder under an AppNamespace subfolder
				' of the system temp path, created on demand.
				Dim tempFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), RENNONOR.AppNamespace, "Data Submission")
				Dim extension As String = ".pdf"

				Dim documentName As String = Nothing
				Dim fileNamePath As String = Nothing

				If Not IO.Directory.Exists(tempFolder) Then IO.Directory.CreateDirectory(tempFolder)
				Try
					Dim report As New Reports.DataSubmission.Template.Report(taxReturnID)
					Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(report)
					documentName = reportHelper.SafeDocumentName()
					' The upload and cleanup below use this path, so it has to name the file
					' SaveAsPDF writes into tempFolder: SafeDocumentName plus .pdf.
					fileNamePath = IO.Path.Combine(tempFolder, $"{documentName}{extension}")

					If Not reportHelper.SaveAsPDF(tempFolder) Then Return ExecuteFailure(reportHelper.ErrorMessage)
				Catch carEx As Structures.CacheItemException
					Return ExecuteFailure(errorMessage, carEx)
				Catch ex As Exception
					AddError($"{errorMessage}:{vbCrLf}{vbCrLf}{ex.Message}")
					Continue For
				End Try

				Dim hr As FileUploadHelperResult = FileUploadHelper.UploadFile(filePathName:=fileNamePath,
																			   ApplicationTypeID:=16,
																			   documentName:=documentName,
																			   extension:=extension,
																			   clientID:=clientID,
																			   folderID:=Nothing)
				' The local PDF is deleted before the upload result is checked, so it is removed
				' whether or not the upload worked.
				If IO.File.Exists(fileNamePath) Then IO.File.Delete(fileNamePath)
				If hr.IsCriticalError Then
					AddError($"An error occurred while uploading the file:{vbCrLf}{vbCrLf}* {hr.CriticalErrorMessage}")
					Continue For
				End If

				saveResult = RENNONOR.DataLayer.TaxReturnFile.Save(TaxReturnID:=taxReturnID, FileRefID:=hr.FileRefID)
				If Not saveResult.Success Then Return ExecuteFailure(saveResult)
			Next

			' 4) Clear Response Request
			' -------------------------
			saveResult = RENNONOR.DataLayer.Config_IsDataSubmissionReportRequired.Execute()
			' The request is cleared even when some rows were skipped with errors.
			If Not saveResult.Success Then Return ExecuteFailure(saveResult)

			Return JobCompletionResult()
		End Function

#End Region
	End Class
End Namespace
