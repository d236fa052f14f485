' Executes the procedure exposed as RENNONOR.DataLayer.LoginSession_Overnight and turns its
' ProcResult into the job's outcome. The procedure name is logged before execution.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class LoginSession_Overnight
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_System_ProcessLoginSession_Overnight", False, False)

        ' The call takes no input other than the schedule row's OVERRIDEQUERYTIMEOUT, read as a
        ' non-null Integer.
        Dim procResult As ProcResult = RENNONOR.DataLayer.LoginSession_Overnight.Execute(
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

        If Not procResult.Success Then
            Return Me.Fail(procResult, Nothing)
        Else
            ' Information from the procedure is added to the log only when the run succeeded.
            If procResult.HasInformation Then
                AddInfo(procResult.InformationString, True, False)
            End If
            Return JobCompletionResult
        End If

    End Function

#End Region
End Class
End Namespace
