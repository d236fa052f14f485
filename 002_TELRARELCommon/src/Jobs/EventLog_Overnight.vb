' Runs the procedure behind RENNONOR.DataLayer.EventLog_Overnight with the timeout taken from the
' schedule row. The call is logged first, and any returned information is logged after a
' successful run.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class EventLog_Overnight
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_System_ProcessEventLog_Overnight", False, False)

        ' Field(Of Integer) on OVERRIDEQUERYTIMEOUT requires the column to be non-null.
        Dim procResult As ProcResult = RENNONOR.DataLayer.EventLog_Overnight.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        ' Failure returns at once through Fail, while success returns JobCompletionResult.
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
