Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Structures

Namespace Jobs

    ''' <summary>
    ''' Brings the database logins, roles and permissions in line with the users
    ''' (SecurityHelper.ProcessAllSecurity), then clears the Config security-refresh request.
    ''' </summary>
    Public Class SecurityRefresh
        Inherits BaseJob

        Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult
            ' Progress, warnings and errors reach this job's log through the three callbacks. A
            ' critical error returns before the Config refresh flag is cleared.
            Dim result As JobHelperResult = SecurityHelper.ProcessAllSecurity(_toAppDbService, AddressOf AddInfo, AddressOf AddWarningMessage, AddressOf AddError)
            If result.IsCriticalError Then
                Return JobCriticalErrorResult(result)
            End If

            AddInfo("Clearing IsSecurityRefresh ...", True)
            ' The flag is cleared only after security processing finished without a critical
            ' error. A failed procedure ends the job as a critical error.
            Dim procResult As ProcResult = _toAppDbService.Config_ClearSecurityRefresh.Execute()
            If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
            End If
            Return JobCompletionResult
        End Function

        ''' <summary>
        ''' This is the method passed as the warning callback, and it forwards each message to
        ''' AddWarning.
        ''' </summary>
        Private Sub AddWarningMessage(warningMessage As String)
            AddWarning(warningMessage)
        End Sub

    End Class

End Namespace
