' Logs and then runs the procedure wrapped by RENNONOR.DataLayer.ErrorLog_Overnight, passing only
' the schedule's query timeout. It then converts the outcome into a job result.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class ErrorLog_Overnight
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_System_ProcessErrorLog_Overnight", False, False)

        Dim procResult As ProcResult = RENNONOR.DataLayer.ErrorLog_Overnight.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        ' On failure the whole ProcResult goes to Fail, so any information it carries is not
        ' logged here.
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
