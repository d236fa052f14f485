Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
''' <summary>
''' One run of a scheduled job: the schedule row it runs from, how it was started, its event log
''' record and its result. The job manager saves the event log record before the job runs
''' (SaveEventLog) and completes it afterwards (CompleteJob).
''' </summary>
Public Class JobExecution

#Region "Properties"

    Public ReadOnly Property DBScheduleJobDataRow As DataRow
    Public ReadOnly Property EventType As Enums.EventType?
    Public ReadOnly Property ScheduleID As Integer?
    Public ReadOnly Property SchedulerID As Integer?
    Public ReadOnly Property ScheduleDateTime As Date?
    Public ReadOnly Property SchedulerName As String
    Public ReadOnly Property ScheduleName As String
    Public ReadOnly Property JobDefID As Integer?

    Public Property EventLogID As Integer?
    Public Property JobExecutionResult As JobExecutionResult

    Public ReadOnly Property JobID As Integer?
        Get
            Return If(DBScheduleJobDataRow Is Nothing, _jobID, DBScheduleJobDataRow.Field(Of Integer?)(DBScheduleJob.Fields.JOBID))
        End Get
    End Property
    Private ReadOnly _jobID As Integer?

    Public ReadOnly Property JobName As String
        Get
            Return DBScheduleJobDataRow?.Field(Of String)(DBScheduleJob.Fields.JOBNAME)
        End Get
    End Property

    ''' <summary>
    ''' True when the run was started by its schedule (not immediately, locally or by a flag).
    ''' </summary>
    Public ReadOnly Property IsSchedule As Boolean
        Get
            Return EventType.HasValue AndAlso EventType.Value = Enums.EventType.Schedule
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' A placeholder built from the requested IDs, used when the schedule row cannot be loaded.
    ''' </summary>
    Public Sub New(jobID As Integer?, jobDefID As Integer?)
        _jobID = jobID
        Me.JobDefID = jobDefID
        JobExecutionResult = New JobExecutionResult(Me)
    End Sub

    Public Sub New(eventType As Enums.EventType, scheduleID As Integer?, dbScheduleJobDataRow As DataRow, scheduleDateTime As Date?, schedulerName As String, scheduleName As String, schedulerID As Integer?)
        Me.EventType = eventType
        Me.ScheduleID = scheduleID
        Me.DBScheduleJobDataRow = dbScheduleJobDataRow
        Me.ScheduleDateTime = scheduleDateTime
        Me.SchedulerName = schedulerName
        Me.ScheduleName = scheduleName
        Me.SchedulerID = schedulerID
        JobExecutionResult = New JobExecutionResult(Me)
    End Sub

#End Region

#Region "Event Log"

    ''' <summary>
    ''' Creates the event log record of this run (status In Progress). Returns False, with the
    ''' error in the result, when it cannot be saved.
    ''' </summary>
    Public Function SaveEventLog() As Boolean
        Dim result = SaveEventLogRecord(Enums.EventStatus.InProgress, Nothing)
        If result.Success Then
            EventLogID = result.ReturnValue
            JobExecutionResult.EventLogID = EventLogID
        Else
            JobExecutionResult.JobErrorMessage = result.ExtendedErrorMessage
        End If
        Return result.Success AndAlso EventLogID.HasValue
    End Function

    ''' <summary>
    ''' Records the result on the event log record and its notes, and mails the alert address when
    ''' the job did not complete cleanly (and the mail server record was found).
    ''' </summary>
    Public Sub CompleteJob(remoteServerCacheItem As CacheItem, Optional customJobName As String = Nothing)
        If JobExecutionResult Is Nothing Then JobExecutionResult = New JobExecutionResult(Me)
        If EventLogID.HasValue Then
            SaveEventLogRecord(JobExecutionResult.Result, JobExecutionResult.JobErrorMessage)
            Common.Helpers.RENNONOR.DataLayer.EventLog_Notes.Save(EventLogID, JobExecutionResult.ResultText)
        End If

        Dim isFailure As Boolean = JobExecutionResult.Result = Enums.EventStatus.AbortedWithCriticalError OrElse JobExecutionResult.Result = Enums.EventStatus.CompletedWithErrors
        If isFailure AndAlso remoteServerCacheItem IsNot Nothing AndAlso remoteServerCacheItem.Success AndAlso remoteServerCacheItem.IsSingleRow Then
            Dim alertAddress As String = Common.Helpers.RENNONOR.AlertEmailAddress
            If Not String.IsNullOrEmpty(alertAddress) Then
                Dim email As New Common.Helpers.EmailHelper With {
                    .Subject = $"{Common.Helpers.RENNONOR.AppDisplayName} Job '{If(customJobName, If(JobName, $"JobID {JobID}"))}': {JobExecutionResult.Result}",
                    .Body = If(JobExecutionResult.ResultText, "").Replace(vbCrLf, "<br/>")
                }
                email.AddRecipient(alertAddress)
                email.Send()
            End If
        End If
    End Sub

    ''' <summary>
    ''' usp_System_SaveEventLog: inserts the record when EventLogID is Nothing (and returns the new
    ''' ID), otherwise updates its status (and notes, when a message is given).
    ''' </summary>
    Private Function SaveEventLogRecord(status As Enums.EventStatus, errorMessage As String) As ProcResult
        Dim params As New List(Of SqlParameter) From {
            ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID),
            ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, JobName),
            ParameterHelper.CreateParameter("EventTypeID", SqlDbType.Int, ParameterDirection.Input, If(EventType.HasValue, CType(EventType.Value, Integer?), Nothing)),
            ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, CInt(status)),
            ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID),
            ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID),
            ParameterHelper.CreateParameter("OperationSubTypeID", SqlDbType.Int, ParameterDirection.Input, DBScheduleJobDataRow?.Field(Of Integer?)(DBScheduleJob.Fields.OPERATIONSUBTYPEID)),
            ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, DBScheduleJobDataRow?.Field(Of String)(DBScheduleJob.Fields.PARAMETERTEXT)),
            ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, errorMessage),
            ParameterHelper.CreateParameter("RequestedByUID", SqlDbType.Int, ParameterDirection.Input, DBScheduleJobDataRow?.Field(Of Integer?)(DBScheduleJob.Fields.REQUESTEDBYUID))
        }
        Dim result As New ProcResult With {.ProcName = "usp_System_SaveEventLog", .RootName = "EventLog", .Parameters = params, .ProcType = Enums.ProcType.SAVE}
        Dim credentials = Common.Helpers.RENNONOR.DataLayer.DBConnection.AppDbCredentials
        Dim conn As New Connection
        Dim qstart As Long = Date.Now.Ticks
        Try
            If Not conn.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                Throw New Exception(conn.ConnectionError)
            End If
            Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = result.ProcName}
            cmd.Parameters.AddRange(params.ToArray)
            cmd.ExecuteNonQuery()
            If cmd.Parameters("@EventLogID").Value IsNot DBNull.Value Then result.ReturnValue = cmd.Parameters("@EventLogID").Value
            result.Finalise(Nothing, qstart)
        Catch ex As SqlException
            result.Finalise(Nothing, qstart, , , ex)
        Catch ex As Exception
            result.Finalise(Nothing, qstart, , ex)
        Finally
            conn.Dispose()
        End Try
        Return result
    End Function

#End Region

End Class
End Namespace
