' Imports pending tax returns from CCH Axcess as a job. Execute checks the config row, logs in
' through one CCHAxcessHelper and generates the import template. It then walks tax years, then
' office names, then the return IDs each office reports, writing a log row before each import
' attempt. The three counters are filled during that walk and read by Finalise. Finalise writes
' the summary and logs out the helper that Execute created, so it relies on Execute having run
' first.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CCHAxcess
Imports TELRAREL.Common.Helpers.CCHAxcess.Models

Namespace Jobs
	Public Class CCHTaxReturnImport
		Inherits BaseJob

#Region " Class Level Declarations "
		''' <summary>
		''' Created at the start of Execute and shared with Finalise, which logs it out; one login
		''' session serves every year and office.
		''' </summary>
		Private _cchAxcessHelper As CCHAxcessHelper
		''' <summary>
		''' Total return IDs found across all years and offices. It is added per office before any
		''' import is tried, so after an early abort it can exceed _successCount plus _failureCount.
		''' </summary>
		Private _cchReturnCount As Integer = 0
		Private _successCount As Integer = 0
		''' <summary>
		''' Counts both failed imports and returns skipped because their log row already holds an
		''' error message.
		''' </summary>
		Private _failureCount As Integer = 0
#End Region

#Region " Constructors "
		Public Sub New(jobExecution As JobExecution)
			MyBase.New(jobExecution)

		End Sub
#End Region

#Region " Methods "
		Public Overrides Function Execute() As Models.JobExecutionResult
			_cchAxcessHelper = New CCHAxcessHelper

			Dim configCacheItem = RENNONOR.DataLayer.Config.Get()
			If Not configCacheItem.Success Then Return ExecuteFailure(configCacheItem)
			' Config must resolve to exactly one row; zero or several rows end the job.
			If Not configCacheItem.IsSingleRow Then Return ExecuteFailure(configCacheItem, True)

			AddInfo("Logging in to CCH ...", True)
			Dim loginResult As IAPIResult = _cchAxcessHelper.Login()
			If loginResult.IsError Then Return ExecuteFailure(loginResult.ErrorMessage)

			AddInfo("Generating Tax Return Import Template ...", True)
			Dim genTemplateResult As IAPIResult = _cchAxcessHelper.GenerateTaxReturnImportTemplate()
			If genTemplateResult.IsError Then Return ExecuteFailure(genTemplateResult.ErrorMessage)

			AddInfo("Getting Tax Year(s) to import ...", True)
			Dim taxyearsResult As IAPIResult(Of Integer()) = _cchAxcessHelper.GetTaxYearsToImport()
			If taxyearsResult.IsError Then Return ExecuteFailure(taxyearsResult.ErrorMessage)

			For Each taxYear As Integer In taxyearsResult.Result
				AddInfo($"Getting CCH ReturnID(s) to import for {taxYear} ...", True)
				Dim officeNames As New List(Of String)

				' In test mode only the fixed 'Training' office is searched. Otherwise every
				' office from Office_List is searched, and an empty office list ends the whole job
				' rather than just this year.
				If _cchAxcessHelper.IsTest Then
					officeNames.Add("Training")
				Else
					Dim offices = RENNONOR.DataLayer.Office_List.Get(True)
					If Not offices.Success Then Return ExecuteFailure(offices)
					If offices.IsEmpty Then Return ExecuteFailure("No Offices to import Tax Returns from")

					officeNames = offices.Data.AsEnumerable.Select(Function(x) x.Field(Of String)(DAL.Silos.Office_List.Fields.CCHOFFICENAME)).ToList
				End If

				For Each officeName As String In officeNames
					AddInfo($"Getting Tax Returns from the '{officeName}' office ...", False)
					' The lambda lets the helper write its own progress lines into this job's log,
					' using the same message and flag pair that AddInfo takes.
					Dim cchReturnIDsResult As IAPIResult(Of List(Of String)) =
						_cchAxcessHelper.GetCCHReturnIDsToImport(taxYear, officeName, Sub(s, b) AddInfo(s, b))
					If cchReturnIDsResult.IsError Then Return ExecuteFailure(cchReturnIDsResult.ErrorMessage)

					Dim cchReturnIDs As List(Of String) = cchReturnIDsResult.Result
					_cchReturnCount += cchReturnIDsResult.Result.Count

					For Each cchReturnID In cchReturnIDs
						AddInfo($"Importing Tax Return {cchReturnID} ...", False)
						Dim crID As New CCHReturnID(cchReturnID)
						Dim isSuccess As Boolean = False

						' The log row is written before the import and read back so its ID can be
						' passed to TaxReturnImport and to the failure log. The client ID and tax
						' year come from parsing the return ID with CCHReturnID.
						Dim saveResult = RENNONOR.DataLayer.CCHTaxReturnImportLog.Save(Nothing, cchReturnID, crID.ClientID, crID.TaxYear, Nothing)
						If Not saveResult.Success Then Return ExecuteFailure(saveResult.ExtendedErrorMessage)
						Dim cchTaxReturnImportLogID As Integer? = saveResult.ReturnValue

						Dim logCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.CCHTaxReturnImportLog.Get(
							cchTaxReturnImportLogID)
						If Not logCacheItem.Success Then Return ExecuteFailure(logCacheItem)
						If Not logCacheItem.IsSingleRow Then Return ExecuteFailure(logCacheItem, True)

						' A log row that already reports an error is an ignore case: it is logged
						' as a warning and nothing is imported. Because isSuccess stays False, it
						' still counts toward _failureCount.
						If logCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.CCHTaxReturnImportLog.Fields.HASERRORMESSAGE) Then
							AddWarning(logCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.CCHTaxReturnImportLog.Fields.ERRORMESSAGE), True)	' This is an ignore case.
						Else
							Dim importResult As IAPIResult = _cchAxcessHelper.TaxReturnImport(cchTaxReturnImportLogID, cchReturnID)
							If importResult.IsError Then
								Dim errorMessage As String = importResult.ErrorMessage

								' A failed import is first recorded against its log row. Only a
								' critical error then aborts the job; other errors are logged and
								' the loop moves to the next return. Example: five IDs where one
								' is flagged, three import and one fails non-critically give 3
								' successes and 2 failures.
								Dim cchTaxReturnImportLog_FailureSaveResult =
									RENNONOR.DataLayer.CCHTaxReturnImportLog_Failure.Execute(errorMessage, cchTaxReturnImportLogID)
								If Not cchTaxReturnImportLog_FailureSaveResult.Success Then Return ExecuteFailure(cchTaxReturnImportLog_FailureSaveResult.ExtendedErrorMessage)

								If importResult.IsCriticalError Then
									Return ExecuteFailure(errorMessage)
								Else
									AddError(errorMessage)
								End If
							Else
								isSuccess = True
							End If
						End If

						If isSuccess Then
							_successCount += 1
						Else
							_failureCount += 1
						End If
					Next
					' A blank separator line is written only after offices that had returns.
					If cchReturnIDs.Count > 0 Then AddInfo("", False)
				Next
			Next

			Return JobCompletionResult()
		End Function

		Friend Overrides Sub Finalise()
			AddSummary($"{_cchReturnCount} Pending import rolled over Tax Return(s) found")
			' The success and failure lines appear only when at least one return ID was found.
			If _cchReturnCount > 0 Then AddSummary($"{_successCount} Tax Return(s) imported successfully")
			If _cchReturnCount > 0 Then AddSummary($"{_failureCount} Tax Return(s) failed to import")

			_cchAxcessHelper.Logout()
		End Sub
#End Region

#Region " Event Handlers "

#End Region

#Region " Helpers "

#End Region

	End Class
End Namespace
