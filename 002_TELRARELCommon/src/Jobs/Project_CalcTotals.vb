' Runs the procedure behind RENNONOR.DataLayer.Project_CalcTotals with optional project and client
' IDs plus two flags. Non-scheduled runs read all four values from job parameters. Scheduled runs
' keep the defaults and force overnight mode. Each value is logged as a procedure argument before
' the call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class Project_CalcTotals
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        Dim projectID As Integer?
        Dim clientID As Integer?
        Dim inclCompletedProjects As Boolean
        Dim isOvernight As Boolean

        ' On a scheduled run nothing is read, so projectID and clientID stay Nothing and
        ' inclCompletedProjects stays False.
        If Not Me._jobExecution.IsSchedule Then
            projectID = GetParameter(Of Integer?)("ProjectID")
            clientID = GetParameter(Of Integer?)("ClientID")
            inclCompletedProjects = GetParameter(Of Boolean)("InclCompletedProjects")
            isOvernight = Me.GetParameter(Of Boolean)("IsOvernight")
        End If

        If Me._jobExecution.IsSchedule Then
            isOvernight = True
        End If

        AddInfo("EXEC usp_ProcessProject_CalcTotals", False, False)
        ' Unset IDs log as NULL. For example, a manual run with ProjectID 42 and no ClientID logs
        ' "@ProjectID = 42" and "@ClientID = NULL".
        AddInfo($"{GeneralHelpers.Space(3)}@ProjectID = {If(projectID?.ToString(), "NULL")}", False, False)
        AddInfo($"{GeneralHelpers.Space(3)}@ClientID = {If(clientID?.ToString(), "NULL")}", False, False)
        AddInfo($"{GeneralHelpers.Space(3)}@InclCompletedProjects = {inclCompletedProjects}", False, False)
        AddInfo($"{GeneralHelpers.Space(3)}@IsOvernight = {isOvernight}", False, False)

        ' The arguments go in the order project, client, completed flag, overnight flag, then the
        ' schedule row's timeout, which must be non-null.
        Dim procResult As ProcResult = RENNONOR.DataLayer.Project_CalcTotals.Execute(
            projectID,
            clientID,
            inclCompletedProjects,
            isOvernight,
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
