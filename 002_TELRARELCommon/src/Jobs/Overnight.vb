' Logs and runs the procedure behind RENNONOR.DataLayer.Overnight, passing the schedule's
' OVERRIDEQUERYTIMEOUT. It then returns Fail or JobCompletionResult based on the ProcResult.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class Overnight
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_System_ProcessOvernight", False, False)

        Dim procResult As ProcResult = RENNONOR.DataLayer.Overnight.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        ' A failed ProcResult is handed to Fail whole. On success, any information string is
        ' logged before completion is returned.
        If Not procResult.Success Then
            Return Me.Fail(procResult, Nothing)
        Else
            If procResult.HasInformation Then
                AddInfo(procResult.InformationString, True, False)
            End If
            Return JobCompletionResult
        End If

    End Function

#End Region
End Class
End Namespace
