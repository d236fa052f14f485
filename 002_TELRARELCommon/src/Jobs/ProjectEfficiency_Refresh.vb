' Runs the procedure behind RENNONOR.DataLayer.ProjectEfficiency_Refresh with an overnight flag
' and an optional project ID. Scheduled runs always use overnight mode with no project ID, while
' other runs take both values from job parameters. Each argument is logged in procedure-call form
' before the call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class ProjectEfficiency_Refresh
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        Dim isOvernight As Boolean
        Dim projectID As Integer?

        ' Parameters are read only for non-scheduled runs, so a scheduled run leaves projectID as
        ' Nothing.
        If Not Me._jobExecution.IsSchedule Then
            isOvernight = Me.GetParameter(Of Boolean)("IsOvernight")
            projectID = GetParameter(Of Integer?)("ProjectID")
        End If

        If Me._jobExecution.IsSchedule Then
            isOvernight = True
        End If

        AddInfo("EXEC usp_ProcessProjectEfficiency_Refresh", False, False)
        AddInfo($"{GeneralHelpers.Space(3)}@IsOvernight = {isOvernight}", False, False)
        ' A missing project ID logs as NULL, so a scheduled run logs "@IsOvernight = True" and
        ' "@ProjectID = NULL".
        AddInfo($"{GeneralHelpers.Space(3)}@ProjectID = {If(projectID?.ToString(), "NULL")}", False, False)

        Dim procResult As ProcResult = RENNONOR.DataLayer.ProjectEfficiency_Refresh.Execute(
            isOvernight,
            projectID,
            Me._jobExecution.DBScheduleJobDataRow.Field(Of Integer)(DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT))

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
