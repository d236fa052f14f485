Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Structures

Namespace Jobs

    ''' <summary>
    ''' Removes the .bak files older than the retention period from the backup folder
    ''' (@BackupFolder, @RetentionDays in the job's parameter text).
    ''' </summary>
    Public Class ManageBackups
        Inherits BaseJob

        Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult
            Dim result As JobHelperResult = New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, _fromAppDBCredentials, _toAppDBCredentials).ManageBackups(AddressOf AddInfo)
            If result.IsCriticalError Then
                Return JobCriticalErrorResult(result.CriticalErrorMessage)
            End If
            Return JobCompletionResult
        End Function

    End Class

End Namespace
