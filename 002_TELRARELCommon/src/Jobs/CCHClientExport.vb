' Exports each client waiting to be sent to CCH, keeps an export-log row per attempt and tallies
' the results for the job summary. Execute logs in, loads all offices, reads the pending clients,
' and then for each row saves a log entry before calling the export with that log's id. A failed
' export is written back to the same log entry. The shared counters are filled by Execute and read
' by Finalise, which also logs out of CCH.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class CCHClientExport
    Inherits BaseJob
    ''' <summary>
    ''' Created only inside Execute, so Finalise's Logout depends on Execute having run first.
    ''' </summary>
    Private _cchAxcessHelper As CCHAxcess.CCHAxcessHelper
    ''' <summary>
    ''' Set once from the pending row count before the loop, so it includes rows never reached if
    ''' the job returns early.
    ''' </summary>
    Private _clientCount As Integer = 0
    Private _successCount As Integer = 0
    Private _failureCount As Integer = 0
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
        _cchAxcessHelper = New CCHAxcess.CCHAxcessHelper

        AddInfo("Logging in to CCH ...", True, False)
        Dim logInResult As CCHAxcess.Models.IAPIResult = _cchAxcessHelper.Login
        ' Each setup step (login, offices, pending list) stops the whole job on error before any
        ' client is touched.
        If logInResult.IsError Then Return [Error](logInResult.ErrorMessage, Nothing, Nothing)

        AddInfo("Getting CCH Office data ...", True, False)
        Dim getOfficesResult As CCHAxcess.Models.IAPIResult = _cchAxcessHelper.GetAllOffices
        If getOfficesResult.IsError Then Return [Error](getOfficesResult.ErrorMessage, Nothing, Nothing)

        AddInfo("Getting Client(s) pending export to CCH ...", True, False)
        Dim readyResult As CacheItem = DataLayer.Client_ReadyToSendToCCH.Get
        If readyResult.Success = False Then Return [Error](readyResult.ExtendedErrorMessage, Nothing, Nothing)

        ' Example: 3 pending rows where the second export returns a non-critical error gives 3
        ' pending, 2 exported and 1 failed.
        _clientCount = readyResult.Data.Rows.Count
        For Each row As DataRow In readyResult.Data.Rows()
            Dim clientId As Integer? = row.Field(Of Integer?)(Client_ReadyToSendToCCH.Fields.CLIENTID)
            Dim clientRef As String = row.Field(Of String)(Client_ReadyToSendToCCH.Fields.CLIENTREF)
            Dim clientName As String = row.Field(Of String)(Client_ReadyToSendToCCH.Fields.CLIENTNAME)

            Dim success As Boolean = False

            AddInfo($"Exporting Client {clientName} ({clientRef}) ...", False, False)

            'Create Log Entry ...
            Dim logResult As ProcResult = DataLayer.CCHClientExportLog.Save(
                                          Nothing, clientId, clientRef
                                      )
            If logResult.Success = False Then Return [Error](logResult.ExtendedErrorMessage, Nothing, Nothing)
            ' The new log id returned by the save links this attempt's export call and any failure
            ' record to one log row.
            Dim logId As Integer? = logResult.ReturnValue

            Dim exportResult As CCHAxcess.Models.IAPIResult = _cchAxcessHelper.ClientExport(
                                                              logId, clientId, clientRef
                                                          )

            If exportResult.IsError Then
                Dim errorMessage As String = exportResult.ErrorMessage
                ' This log-failure procedure takes the log id first and the message second, the
                ' opposite order from the tax-return one.
                Dim exportFailureResult As ProcResult = DataLayer.CCHClientExportLog_Failure.Execute(
                                                        logId, errorMessage)
                ' The failure is recorded before the critical check, so even a job-stopping error
                ' leaves its log row marked.
                If exportFailureResult.Success = False Then Return [Error](exportFailureResult.ExtendedErrorMessage, Nothing, Nothing)
                ' A critical error ends the job at once, while warnings and ordinary errors only
                ' count this client as failed and move on.
                If exportResult.IsCriticalError Then Return [Error](errorMessage, Nothing, Nothing)
                If exportResult.IsWarning Then AddWarning(errorMessage, True) Else AddError(errorMessage)
            Else
                success = True
            End If

            If success Then
                _successCount += 1
            Else
                _failureCount += 1
            End If
        Next
        Return JobCompletionResult
    End Function

    Friend Overrides Sub Finalise()

        AddSummary($"{_clientCount} Client(s) pending export to CCH")

        ' Success and failure lines are added only when there was something to export, so an empty
        ' run reports just the zero count.
        If _clientCount > 0 Then
            AddSummary($"{_successCount} Client(s) exported successfully")
        End If

        If _clientCount > 0 Then
            AddSummary($"{_failureCount} Client(s) failed to export")
        End If

        _cchAxcessHelper.Logout()
    End Sub
End Class
End Namespace
