' Runs the workflow action refresh through the data layer after logging the EXEC text to the job
' info. The schedule row's nullable OVERRIDEQUERYTIMEOUT is passed through as the query timeout.
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs

    Public Class WorkflowAction_Refresh
        Inherits BaseJob

        Public Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            AddInfo("EXEC usp_ProcessWorkflowAction_Refresh")

            Dim procResult = DataLayer.WorkflowAction_Refresh.Execute(_jobExecution.DBScheduleJobDataRow.Field(Of Integer?)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))
            ' A failed result aborts the job with its extended error message. On success, any
            ' information the procedure returns is appended to the log before the run completes.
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
