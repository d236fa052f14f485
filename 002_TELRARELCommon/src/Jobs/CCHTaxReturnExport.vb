' Exports each tax return waiting for CCH, logging every attempt and skipping the CCH call when
' the saved log already carries an error. Execute logs in, reads the pending returns, and for each
' one saves a log entry, then reads that entry back by its new id. If the read-back row has an
' error message, the log is marked failed, the return's totals are recalculated, and a GoTo jumps
' past the export to the counters. Otherwise the export runs and any error is written to the same
' log entry. Finalise reports the counters and logs out.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class CCHTaxReturnExport
    Inherits BaseJob
    ''' <summary>
    ''' Assigned only in Execute, so Finalise's Logout relies on Execute having run first.
    ''' </summary>
    Private _cchAxcessHelper As CCHAxcess.CCHAxcessHelper
    Private _taxReturnCount As Integer = 0
    Private _successCount As Integer = 0
    Private _failureCount As Integer = 0
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
        _cchAxcessHelper = New CCHAxcess.CCHAxcessHelper

        AddInfo("Logging in to CCH ...", True, False)
        Dim logInResult As CCHAxcess.Models.IAPIResult = _cchAxcessHelper.Login
        If logInResult.IsError Then Return [Error](logInResult.ErrorMessage, Nothing, Nothing)

        AddInfo("Getting TDO Submission(s) pending export to CCH ...", True, False)
        Dim readyResult As CacheItem = DataLayer.TaxReturn_ReadyToSendToCCH.Get
        If readyResult.Success = False Then Return [Error](readyResult.ExtendedErrorMessage, Nothing, Nothing)

        ' Counted before the loop, so rows left unprocessed by an early return are still included
        ' in the pending total.
        _taxReturnCount = readyResult.Data.Rows.Count
        For Each row As DataRow In readyResult.Data.Rows()
            Dim taxReturnId As Integer? = row.Field(Of Integer?)(TaxReturn_ReadyToSendToCCH.Fields.TAXRETURNID)
            Dim clientId As Integer? = row.Field(Of Integer?)(TaxReturn_ReadyToSendToCCH.Fields.CLIENTID)
            Dim cchReturnId As String = row.Field(Of String)(TaxReturn_ReadyToSendToCCH.Fields.CCHRETURNID)

            Dim success As Boolean = False

            AddInfo($"Exporting TDO Submission to {cchReturnId} ...", False, False)

            'Create Log Entry ...
            Dim logResult As ProcResult = DataLayer.CCHTaxReturnExportLog.Save(
                                          Nothing, taxReturnId, cchReturnId, Nothing
                                      )
            If logResult.Success = False Then Return [Error](logResult.ExtendedErrorMessage, Nothing, Nothing)
            ' The saved log's id is used both to read the row back and to pass to the export and
            ' failure procedures.
            Dim logId As Integer? = logResult.ReturnValue

            ' The log is read back because the save itself can leave an error message on the row,
            ' which decides whether to export at all.
            Dim cacheItem_Log As CacheItem = DataLayer.CCHTaxReturnExportLog.Get(Nothing, logId, Nothing, Nothing, Nothing)
            If cacheItem_Log.Success = False Then
                Return [Error](cacheItem_Log, False, False, Nothing)
            ElseIf cacheItem_Log.IsSingleRow = False Then
                ' Anything other than exactly one row for the new log id stops the job, since the
                ' checks below read Rows(0).
                Return [Error](cacheItem_Log, True, False, Nothing)
            Else
                ' A pre-existing error is reported as a warning, not an error, and still counts
                ' this return as failed.
                If cacheItem_Log.Data.Rows(0).Field(Of Boolean)(CCHTaxReturnExportLog.Fields.HASERRORMESSAGE) = True Then
                    Dim errorMessage As String = cacheItem_Log.Data.Rows(0).Field(Of String)(CCHTaxReturnExportLog.Fields.ERRORMESSAGE)
                    AddWarning(errorMessage, True)
                    ' This procedure takes the message first and the log id second, the opposite
                    ' order from the client-export one.
                    Dim logFailureResult As ProcResult = DataLayer.CCHTaxReturnExportLog_Failure.Execute(errorMessage, logId)
                    If logFailureResult.Success = False Then Return [Error](logFailureResult.ExtendedErrorMessage, Nothing, Nothing)
                    Dim cacheTaxReturnTotalsResult As ProcResult = DataLayer.TaxReturn_CalcTotals.Execute(
                                                            taxReturnId,
                                                            Nothing,
                                                            False,
                                                            Nothing
                                                       )
                    If cacheTaxReturnTotalsResult.Success = False Then
                        Return [Error](cacheTaxReturnTotalsResult.ExtendedErrorMessage, Nothing, Nothing)
                    Else
                        ' The jump skips the export call while success is still False, so the
                        ' return falls into the failure count below.
                        GoTo JumpOverExportCallToCCACheck
                    End If
                End If
            End If

            Dim exportResult As CCHAxcess.Models.IAPIResult = _cchAxcessHelper.TaxReturnExport(
                                                              logId, taxReturnId, cchReturnId)

            If exportResult.IsError Then
                Dim errorMessage As String = exportResult.ErrorMessage
                Dim exportFailureResult As ProcResult = DataLayer.CCHTaxReturnExportLog_Failure.Execute(
                                                        errorMessage, logId)
                If exportFailureResult.Success = False Then Return [Error](exportFailureResult.ExtendedErrorMessage, Nothing, Nothing)
                ' Critical errors end the job after the failure is logged, while other errors only
                ' count this return as failed.
                If exportResult.IsCriticalError Then Return [Error](errorMessage, Nothing, Nothing)
                If exportResult.IsWarning Then AddWarning(errorMessage, True) Else AddError(errorMessage)
            Else
                success = True
            End If
' Both paths meet here: the export path, and the skipped path reached by the jump, which always
' counts as a failure.
JumpOverExportCallToCCACheck:
            If success Then
                _successCount += 1
            Else
                _failureCount += 1
            End If
        Next
        Return JobCompletionResult
    End Function

    Friend Overrides Sub Finalise()

        AddSummary($"{_taxReturnCount} TDO Submission(s) pending export to CCH")

        ' Success and failure lines appear only when at least one tax return was pending.
        If _taxReturnCount > 0 Then
            AddSummary($"{_successCount} TDO Submission(s) exported successfully")
        End If

        If _taxReturnCount > 0 Then
            AddSummary($"{_failureCount} TDO Submission(s) failed to export")
        End If

        _cchAxcessHelper.Logout()
    End Sub
End Class
End Namespace
