' Logs and runs the procedure behind RENNONOR.DataLayer.RefreshIndexes, whose only argument is the
' schedule row's OVERRIDEQUERYTIMEOUT. It returns Fail or the completion result accordingly.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class RefreshIndexes
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_Admin_ProcessRefreshIndexes", False, False)

        ' Field(Of Integer) requires OVERRIDEQUERYTIMEOUT to be non-null on the schedule row.
        Dim procResult As ProcResult = RENNONOR.DataLayer.RefreshIndexes.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        If Not procResult.Success Then
            Return Me.Fail(procResult, Nothing)
        Else
            ' Information is logged only after a successful run.
            If procResult.HasInformation Then
                AddInfo(procResult.InformationString, True, False)
            End If
            Return JobCompletionResult
        End If

    End Function

#End Region
End Class
End Namespace
