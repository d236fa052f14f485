' Runs one scheduled job and returns its outcome. Execute first loads the schedule job row and the
' remote server record with key 1, and any failed or non-single-row lookup yields an
' AbortedWithCriticalError result. Otherwise the row is patched with caller overrides, wrapped in
' a new JobExecution and logged. The job class is then chosen from the operation subtype and, for
' subtypes 54 and 27, from the job ID, and that job is run against the saved event log ID. Unless
' an exception escapes outside the Try block, control ends at CompleteJob, which receives the
' shared remote server item.
Imports TELRAREL.Common.DAL.Constants.ApplicationDefaultConstants
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.ModelsDB
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
  Public Class JobManager
    ''' <summary>
    ''' Shared by every caller and overwritten at the start of each Execute, it holds the most
    ''' recent remote server lookup; the same call later hands it to CompleteJob.
    ''' </summary>
    Private Shared _remoteServerCacheItem As CacheItem

    ''' <summary>
    ''' Every argument is optional. A jobID takes precedence over jobDefID for the lookup, a
    ''' scheduleID makes the run a Schedule event, and localUserID and parameterText override fields
    ''' on the loaded row. A result is returned even when the run aborts, with Result and
    ''' JobErrorMessage describing the failure.
    ''' </summary>
    Public Shared Function Execute(Optional ByVal jobID As Integer? = Nothing, Optional ByVal jobDefID As Integer? = Nothing,
        Optional ByVal scheduleID As Integer? = Nothing, Optional ByVal schedulerID As Integer? = Nothing, Optional ByVal scheduleDateTime As DateTime? = Nothing,
        Optional ByVal schedulerName As String = Nothing, Optional ByVal scheduleName As String = Nothing,
        Optional ByVal parameterText As String = Nothing, Optional ByVal localUserID As Integer? = Nothing) As JobExecutionResult
      ' This stays Nothing when no job class matches or construction throws. Later steps test it
      ' before running TryExecute and ClearAppDbService, and CompleteJob receives Nothing as the
      ' custom job name in that case.
      Dim newJob As BaseJob = Nothing

      ' This preliminary execution is built from the IDs alone, so the failure branches below have
      ' a result object to fill before any row is available; it is replaced once the row has been
      ' loaded.
      Dim jobExecution As New JobExecution(jobID, jobDefID)

      ' The lookup keys on jobID when one is given and ignores jobDefID; for example, jobID = 5
      ' with jobDefID = 9 looks up job 5. Only when jobID is absent is jobDefID used.
      Dim scheduleJobCacheItem = If(Not jobID.HasValue, DataLayer.DBScheduleJob.Get(False, jobDefID, Nothing, Nothing), DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing))
      ' The remote server record is fetched before any check, so it is assigned on every call,
      ' including ones that later abort on the schedule job lookup.
      _remoteServerCacheItem = DataLayer.RemoteServer.Get(1, Nothing)

      ' The checks run in a fixed order (remote server success, remote server row, schedule job
      ' success, schedule job row), and only the first failure's message is kept.
      If Not _remoteServerCacheItem.Success Then
        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
        jobExecution.JobExecutionResult.JobErrorMessage = _remoteServerCacheItem.ExtendedErrorMessage
      ElseIf Not _remoteServerCacheItem.IsSingleRow Then
        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
        jobExecution.JobExecutionResult.JobErrorMessage = "The Email Remote Server record could not be found"
      ElseIf Not scheduleJobCacheItem.Success Then
        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
        jobExecution.JobExecutionResult.JobErrorMessage = scheduleJobCacheItem.ExtendedErrorMessage
      ElseIf Not scheduleJobCacheItem.IsSingleRow Then
        jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
        ' The message names whichever key drove the lookup and the application database name in
        ' upper case.
        jobExecution.JobExecutionResult.JobErrorMessage = $"The DBScheduleJob record for {If(jobID.HasValue, $"JobID = {jobID}", $"JobDefID = {jobDefID}")} could not be found, please deploy {DataLayer.DBConnection.AppDbCredentials.Database.ToUpper()} Schedules"
      Else
        ' The row fields are edited in memory before the row goes to the JobExecution constructor,
        ' so the overrides below are what the job sees.
        With scheduleJobCacheItem.Data.Rows(0)
          If localUserID.HasValue Then
            ' This overrides the requesting user only when the caller supplied a local user;
            ' otherwise the stored value stands.
            .SetField(Of Integer?)(DBScheduleJob.Fields.REQUESTEDBYUID, localUserID)
          End If

          ' Nothing leaves the stored parameter text in place, but an empty string still
          ' overwrites it.
          If Not parameterText Is Nothing Then
            .SetField(Of String)(DBScheduleJob.Fields.PARAMETERTEXT, parameterText)
          End If

          ' This read sits outside the Try block, so a failure to read ISIMMEDIATE as a Boolean is
          ' not turned into a job result here.
          Dim isImmediate As Boolean = .Field(Of Boolean)(DBScheduleJob.Fields.ISIMMEDIATE)

          ' The event type is chosen by precedence. A scheduleID wins even for an immediate job;
          ' failing that, an immediate job is Immediate even when a local user is given; failing
          ' that, a local user gives Local; anything else is Flagged.
          Dim newEventType As EventType = If(scheduleID.HasValue, EventType.Schedule,
                                          If(isImmediate, EventType.Immediate,
                                             If(localUserID.HasValue, EventType.Local, EventType.Flagged)))

          ' This replaces the preliminary execution, so from here on the returned result belongs
          ' to this instance built from the patched row.
          jobExecution = New JobExecution(newEventType, scheduleID, scheduleJobCacheItem.Data.Rows(0), scheduleDateTime, schedulerName, scheduleName, schedulerID)

          ' The event log must be saved before any job runs, because TryExecute is given the
          ' EventLogID this call produces.
          If Not jobExecution.SaveEventLog Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            ' The JOBID is read as a nullable, so a null value leaves the ID empty in the message.
            jobExecution.JobExecutionResult.JobErrorMessage = $"An error occurred while creating the Event Log record for JobID = {.Field(Of Integer?)(DBScheduleJob.Fields.JOBID)}"
          Else
            ' The Try covers both choosing and constructing the job and running it, so a
            ' constructor that throws is reported the same way as a failure during execution.
            Try
              ' The operation subtype picks the job class directly, except that 54 and 27 are
              ' split further by job ID. An unmatched value records an error and leaves newJob as
              ' Nothing.
              Select Case .Field(Of Integer?)(DBScheduleJob.Fields.OPERATIONSUBTYPEID)
                Case 30 'Backup Bak
                  newJob = New BakBackup(jobExecution)
                Case 33 'Manage Backups
                  newJob = New ManageBackups(jobExecution)
                Case 45 'Security Refresh
                  newJob = New SecurityRefresh(jobExecution)
                Case 57 'SQL Timeout Alert
                  newJob = New SQLTimeoutAlert(jobExecution)
                Case 53 'Web Form Action Notification
                  newJob = New WebsiteActionNotification(jobExecution)
                Case 43 'File System Exceptions
                  newJob = New FileChecker(jobExecution)
                Case 52 'File Ref DeleteOrphans
                  newJob = New FileRef_DeleteOrphans(jobExecution)
                Case 54 'Stored Proc Jobs
                  ' Every one of the twelve stored-procedure job classes is reachable from four
                  ' job IDs; for example, 1640, 1641, 1846 and 1845 all create
                  ' Address_DeleteOrphans. A new ID needs its own Case here.
                  Select Case .Field(Of Integer?)(DBScheduleJob.Fields.JOBID)
                    Case 1640 'spAddress_DeleteOrphans
                      newJob = New Address_DeleteOrphans(jobExecution)
                    Case 2262 'spDBUser_DeleteIsNotVerified
                      newJob = New DBUser_DeleteIsNotVerified(jobExecution)
                    Case 1632 'spErrorLog_Overnight
                      newJob = New ErrorLog_Overnight(jobExecution)
                    Case 1634 'spEventLog_Overnight
                      newJob = New EventLog_Overnight(jobExecution)
                    Case 1636 'spLoginSession_Overnight
                      newJob = New LoginSession_Overnight(jobExecution)
                    Case 1934 'spOvernight
                      newJob = New Overnight(jobExecution)
                    Case 1644 'spProject_CalcTotals
                      newJob = New Project_CalcTotals(jobExecution)
                    Case 1648 'spProjectEfficiency_Refresh
                      newJob = New ProjectEfficiency_Refresh(jobExecution)
                    Case 1143 'spRefreshIndexes
                      newJob = New RefreshIndexes(jobExecution)
                    Case 1642 'spTeamLeaveAllowance_Refresh
                      newJob = New TeamLeaveAllowance_Refresh(jobExecution)
                    Case 1650 'spTimesheetKPI_Refresh
                      newJob = New TimesheetKPI_Refresh(jobExecution)
                    Case 1646 'spWorkflowAction_Refresh
                      newJob = New WorkflowAction_Refresh(jobExecution)
                    Case 1641 'spAddress_DeleteOrphans
                      newJob = New Address_DeleteOrphans(jobExecution)
                    Case 2265 'spDBUser_DeleteIsNotVerified
                      newJob = New DBUser_DeleteIsNotVerified(jobExecution)
                    Case 1633 'spErrorLog_Overnight
                      newJob = New ErrorLog_Overnight(jobExecution)
                    Case 1635 'spEventLog_Overnight
                      newJob = New EventLog_Overnight(jobExecution)
                    Case 1637 'spLoginSession_Overnight
                      newJob = New LoginSession_Overnight(jobExecution)
                    Case 1937 'spOvernight
                      newJob = New Overnight(jobExecution)
                    Case 1645 'spProject_CalcTotals
                      newJob = New Project_CalcTotals(jobExecution)
                    Case 1649 'spProjectEfficiency_Refresh
                      newJob = New ProjectEfficiency_Refresh(jobExecution)
                    Case 1172 'spRefreshIndexes
                      newJob = New RefreshIndexes(jobExecution)
                    Case 1643 'spTeamLeaveAllowance_Refresh
                      newJob = New TeamLeaveAllowance_Refresh(jobExecution)
                    Case 1651 'spTimesheetKPI_Refresh
                      newJob = New TimesheetKPI_Refresh(jobExecution)
                    Case 1647 'spWorkflowAction_Refresh
                      newJob = New WorkflowAction_Refresh(jobExecution)
                    Case 1846 'spAddress_DeleteOrphans
                      newJob = New Address_DeleteOrphans(jobExecution)
                    Case 2264 'spDBUser_DeleteIsNotVerified
                      newJob = New DBUser_DeleteIsNotVerified(jobExecution)
                    Case 1840 'spErrorLog_Overnight
                      newJob = New ErrorLog_Overnight(jobExecution)
                    Case 1842 'spEventLog_Overnight
                      newJob = New EventLog_Overnight(jobExecution)
                    Case 1844 'spLoginSession_Overnight
                      newJob = New LoginSession_Overnight(jobExecution)
                    Case 1936 'spOvernight
                      newJob = New Overnight(jobExecution)
                    Case 1850 'spProject_CalcTotals
                      newJob = New Project_CalcTotals(jobExecution)
                    Case 1854 'spProjectEfficiency_Refresh
                      newJob = New ProjectEfficiency_Refresh(jobExecution)
                    Case 1729 'spRefreshIndexes
                      newJob = New RefreshIndexes(jobExecution)
                    Case 1848 'spTeamLeaveAllowance_Refresh
                      newJob = New TeamLeaveAllowance_Refresh(jobExecution)
                    Case 1856 'spTimesheetKPI_Refresh
                      newJob = New TimesheetKPI_Refresh(jobExecution)
                    Case 1852 'spWorkflowAction_Refresh
                      newJob = New WorkflowAction_Refresh(jobExecution)
                    Case 1845 'spAddress_DeleteOrphans
                      newJob = New Address_DeleteOrphans(jobExecution)
                    Case 2263 'spDBUser_DeleteIsNotVerified
                      newJob = New DBUser_DeleteIsNotVerified(jobExecution)
                    Case 1839 'spErrorLog_Overnight
                      newJob = New ErrorLog_Overnight(jobExecution)
                    Case 1841 'spEventLog_Overnight
                      newJob = New EventLog_Overnight(jobExecution)
                    Case 1843 'spLoginSession_Overnight
                      newJob = New LoginSession_Overnight(jobExecution)
                    Case 1935 'spOvernight
                      newJob = New Overnight(jobExecution)
                    Case 1849 'spProject_CalcTotals
                      newJob = New Project_CalcTotals(jobExecution)
                    Case 1853 'spProjectEfficiency_Refresh
                      newJob = New ProjectEfficiency_Refresh(jobExecution)
                    Case 1728 'spRefreshIndexes
                      newJob = New RefreshIndexes(jobExecution)
                    Case 1847 'spTeamLeaveAllowance_Refresh
                      newJob = New TeamLeaveAllowance_Refresh(jobExecution)
                    Case 1855 'spTimesheetKPI_Refresh
                      newJob = New TimesheetKPI_Refresh(jobExecution)
                    Case 1851 'spWorkflowAction_Refresh
                      newJob = New WorkflowAction_Refresh(jobExecution)
                    Case Else
                      ' An unknown job ID under subtype 54 aborts with a message naming the row's
                      ' JOBNAME, and no job is created or run.
                      jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                      jobExecution.JobExecutionResult.JobErrorMessage = $"The Exec Proc Job '{.Field(Of String)(DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
                  End Select
                Case 27 'Custom
                  ' Every one of the twelve custom job classes is likewise reachable from four job
                  ' IDs; for example, 1395, 1396, 1401 and 1398 all create CCHClientExport.
                  Select Case .Field(Of Integer?)(DBScheduleJob.Fields.JOBID)
                    Case 1395 'CCH Client Export
                      newJob = New CCHClientExport(jobExecution)
                    Case 1405 'CCH Client Export Notification
                      newJob = New CCHClientExportNotification(jobExecution)
                    Case 1391 'CCH Tax Return Export
                      newJob = New CCHTaxReturnExport(jobExecution)
                    Case 1407 'CCH Tax Return Export Notification
                      newJob = New CCHTaxReturnExportNotification(jobExecution)
                    Case 1389 'CCH Tax Return Import
                      newJob = New CCHTaxReturnImport(jobExecution)
                    Case 1269 'Client Tax Return Reminder
                      newJob = New ClientTaxReturnReminder(jobExecution)
                    Case 1270 'Data Submission Report Generator
                      newJob = New DataSubmissionReportGenerator(jobExecution)
                    Case 1530 'Engagement Letter Terms Emailer
                      newJob = New EngagementLetterTermsEmailer(jobExecution)
                    Case 1308 'Help Text Update
                      newJob = New HelpTextUpdate(jobExecution)
                    Case 1318 'Tax Return Consent Emailer
                      newJob = New TaxReturnConsentEmailer(jobExecution)
                    Case 1205 'Tax Return Notification
                      newJob = New TaxReturnNotification(jobExecution)
                    Case 1158 'Web Caption Update
                      newJob = New WebCaptionUpdate(jobExecution)
                    Case 1396 'CCH Client Export
                      newJob = New CCHClientExport(jobExecution)
                    Case 1406 'CCH Client Export Notification
                      newJob = New CCHClientExportNotification(jobExecution)
                    Case 1392 'CCH Tax Return Export
                      newJob = New CCHTaxReturnExport(jobExecution)
                    Case 1408 'CCH Tax Return Export Notification
                      newJob = New CCHTaxReturnExportNotification(jobExecution)
                    Case 1390 'CCH Tax Return Import
                      newJob = New CCHTaxReturnImport(jobExecution)
                    Case 1703 'Client Tax Return Reminder
                      newJob = New ClientTaxReturnReminder(jobExecution)
                    Case 1416 'Data Submission Report Generator
                      newJob = New DataSubmissionReportGenerator(jobExecution)
                    Case 1531 'Engagement Letter Terms Emailer
                      newJob = New EngagementLetterTermsEmailer(jobExecution)
                    Case 1309 'Help Text Update
                      newJob = New HelpTextUpdate(jobExecution)
                    Case 1319 'Tax Return Consent Emailer
                      newJob = New TaxReturnConsentEmailer(jobExecution)
                    Case 1206 'Tax Return Notification
                      newJob = New TaxReturnNotification(jobExecution)
                    Case 1176 'Web Caption Update
                      newJob = New WebCaptionUpdate(jobExecution)
                    Case 1401 'CCH Client Export
                      newJob = New CCHClientExport(jobExecution)
                    Case 1403 'CCH Client Export Notification
                      newJob = New CCHClientExportNotification(jobExecution)
                    Case 1393 'CCH Tax Return Export
                      newJob = New CCHTaxReturnExport(jobExecution)
                    Case 1409 'CCH Tax Return Export Notification
                      newJob = New CCHTaxReturnExportNotification(jobExecution)
                    Case 1388 'CCH Tax Return Import
                      newJob = New CCHTaxReturnImport(jobExecution)
                    Case 1702 'Client Tax Return Reminder
                      newJob = New ClientTaxReturnReminder(jobExecution)
                    Case 1271 'Data Submission Report Generator
                      newJob = New DataSubmissionReportGenerator(jobExecution)
                    Case 1529 'Engagement Letter Terms Emailer
                      newJob = New EngagementLetterTermsEmailer(jobExecution)
                    Case 1307 'Help Text Update
                      newJob = New HelpTextUpdate(jobExecution)
                    Case 1317 'Tax Return Consent Emailer
                      newJob = New TaxReturnConsentEmailer(jobExecution)
                    Case 1204 'Tax Return Notification
                      newJob = New TaxReturnNotification(jobExecution)
                    Case 1157 'Web Caption Update
                      newJob = New WebCaptionUpdate(jobExecution)
                    Case 1398 'CCH Client Export
                      newJob = New CCHClientExport(jobExecution)
                    Case 1404 'CCH Client Export Notification
                      newJob = New CCHClientExportNotification(jobExecution)
                    Case 1394 'CCH Tax Return Export
                      newJob = New CCHTaxReturnExport(jobExecution)
                    Case 1410 'CCH Tax Return Export Notification
                      newJob = New CCHTaxReturnExportNotification(jobExecution)
                    Case 1387 'CCH Tax Return Import
                      newJob = New CCHTaxReturnImport(jobExecution)
                    Case 1268 'Client Tax Return Reminder
                      newJob = New ClientTaxReturnReminder(jobExecution)
                    Case 1267 'Data Submission Report Generator
                      newJob = New DataSubmissionReportGenerator(jobExecution)
                    Case 1528 'Engagement Letter Terms Emailer
                      newJob = New EngagementLetterTermsEmailer(jobExecution)
                    Case 1306 'Help Text Update
                      newJob = New HelpTextUpdate(jobExecution)
                    Case 1316 'Tax Return Consent Emailer
                      newJob = New TaxReturnConsentEmailer(jobExecution)
                    Case 1203 'Tax Return Notification
                      newJob = New TaxReturnNotification(jobExecution)
                    Case 1156 'Web Caption Update
                      newJob = New WebCaptionUpdate(jobExecution)
                    Case Else
                      ' An unknown custom job ID aborts before any job object exists, so
                      ' TryExecute and ClearAppDbService are both skipped.
                      jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                      jobExecution.JobExecutionResult.JobErrorMessage = $"The Custom Job '{.Field(Of String)(DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
                  End Select
                Case Else
                  ' Any subtype other than those listed ends here, with the row's JOBNAME in the
                  ' message.
                  jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                  jobExecution.JobExecutionResult.JobErrorMessage = $"The Job '{.Field(Of String)(DBScheduleJob.Fields.JOBNAME)}' was not recognised by the Job Manager"
              End Select

              ' Skipping the run when no class matched keeps the error result set by the Case Else
              ' branch.
              If Not newJob Is Nothing Then
                ' The result returned by TryExecute replaces the whole result object, so nothing
                ' set on the previous one survives.
                jobExecution.JobExecutionResult = newJob.TryExecute(jobExecution.EventLogID)
              End If
            Catch ex As Exception
              ' A thrown exception overrides any result, including one TryExecute had already
              ' returned. The message puts two line breaks before the exception text, and the
              ' exception object is kept for later handling.
              jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
              jobExecution.JobExecutionResult.JobErrorMessage = $"An error occurred while executing the Job:{vbCrLf}{vbCrLf}{ex.Message}"
              jobExecution.JobExecutionResult.JobException = ex
            Finally
              ' Whether the job ran normally or threw, ClearAppDbService is called on any job
              ' object that was created.
              If Not newJob Is Nothing Then
                newJob.ClearAppDbService
              End If
            End Try
          End If
        End With
      End If

      ' Aborted runs reach this point too, so the preliminary execution from earlier can be
      ' completed. The shared remote server item is passed even when its lookup failed, and the
      ' null-conditional passes Nothing as the name when no job was created.
      jobExecution.CompleteJob(_remoteServerCacheItem, newJob?.CustomJobName)
      ' This drops the reference to the finished job once completion no longer needs it.
      newJob = Nothing

      ' The returned result belongs to whichever JobExecution is current: the preliminary one when
      ' validation failed, otherwise the one built from the row.
      Return jobExecution.JobExecutionResult
    End Function
  End Class
End Namespace
