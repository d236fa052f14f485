' Runs the team leave allowance refresh through the data layer after logging the EXEC text to the
' job info. The schedule row's OVERRIDEQUERYTIMEOUT, which may be null, is passed through as the
' query timeout.
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs

    Public Class TeamLeaveAllowance_Refresh
        Inherits BaseJob

        Public Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            AddInfo("EXEC usp_ProcessTeamLeaveAllowance_Refresh")

            Dim procResult = DataLayer.TeamLeaveAllowance_Refresh.Execute(_jobExecution.DBScheduleJobDataRow.Field(Of Integer?)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))
            ' A failed result aborts the job with its extended error message. On success, any
            ' returned information is appended to the log before completing.
            If Not procResult.Success Then
                Return Me.JobCriticalErrorResult(procResult)
            Else
                If procResult.HasInformation Then
                    AddInfo(procResult.InformationString)
                End If
            End If
            Return JobCompletionResult
        End Function

    End Class

End Namespace
