' Runs the usp_ProcessProjectQuality_Refresh stored procedure for an optional project and reports
' the outcome as a ProcResult, then clears the caches the refresh may have made stale. Execute
' opens a connection from the stored credentials and hooks Proc_InfoMessage to gather server
' messages into _infoMessage. It then executes the procedure and records either success or the
' caught exception through ProcResult.Finalise, so procedure errors come back in the result
' instead of being rethrown. Its Finally block attaches the messages, unhooks the handler, calls
' this namespace's CacheExpiry and closes the connection on every path. The DAL busy indicator
' callbacks wrap the whole run.
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_Refresh

	Public Class API
		''' <summary>
		''' Held for the life of the instance; each Execute opens a new connection with these
		''' values.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Replaced by a fresh builder on each Execute, filled by Proc_InfoMessage and handed to
		''' ProcResult.Information in the Finally.
		''' </summary>
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProjectQuality_Refresh"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one item has the id. For example, two items with id 5
				' give Count 2, so the result is False, as it is for none.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		#Region "Constructors"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		#End Region

		#Region "Exec Functions"

		''' <summary>
		''' A Nothing ProjectID is still added as the parameter value; how it reaches SQL depends on
		''' ParameterHelper.CreateParameter.
		''' </summary>
		Public Function Execute(Optional ProjectID As Integer? = Nothing) As ProcResult
			Dim sqlParams As New List(Of SqlParameter)
			Dim outputParamValue As String = Nothing

			' Stamped before anything can fail, so a failed call still counts as activity.
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				sqlParams.Add(ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID))

				Dim procResult As New ProcResult With {
					.ProcName = "usp_ProcessProjectQuality_Refresh",
					.RootName = "ProjectQuality_Refresh",
					.Parameters = sqlParams,
					.ProcType = Enums.ProcType.PROCESS
				}

				' The ?. makes this a no-op when no callback is set; the matching hide sits in the
				' outer Finally.
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim dataLayerConn As New Connection
				Dim procCmd As New SqlCommand
				' Start ticks go to Finalise on every path, so success and failure results are
				' both timed from here.
				Dim procStartTicks As Long = DateTime.Now.Ticks

				_infoMessage = New StringBuilder
				Try

					' A failed open becomes an exception that the generic Catch records in the
					' ProcResult.
					If Not dataLayerConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dataLayerConn.ConnectionError)
					End If

					procCmd.Connection = dataLayerConn.Conn
					procCmd.CommandType = CommandType.StoredProcedure
					' The timeout is looked up per procedure rather than left at the SqlCommand
					' default.
					procCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessProjectQuality_Refresh)
					procCmd.CommandText = procResult.ProcName
					procCmd.Parameters.AddRange(sqlParams.ToArray)

					' Hooked before execution so messages raised during the run are captured.
					AddHandler procCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					'execute the proc
					procCmd.ExecuteNonQuery()

					'Finalise the procResult
					procResult.Finalise(outputParamValue, procStartTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					' SqlException is caught ahead of the general case and passed in its own
					' Finalise argument.
					procResult.Finalise(outputParamValue, procStartTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					procResult.Finalise(outputParamValue, procStartTicks, Nothing, ex, Nothing, False)
				Finally
					'Capture the information message output
					procResult.Information = _infoMessage
					' Connection is still Nothing if opening failed before it was assigned. The
					' cache expiry that follows runs on every path, so caches are cleared even
					' when the refresh failed.
					If procCmd.Connection IsNot Nothing Then
						RemoveHandler procCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					'Expire the named cache
					CacheExpiry.ExpireProcessRelatedCache()

					If dataLayerConn IsNot Nothing Then dataLayerConn.CloseConn()
					dataLayerConn.Dispose()
				End Try

				' Callers must inspect the ProcResult for errors, because procedure failures do
				' not throw.
				Return procResult

			Finally
				' Hides the indicator even when an exception escapes the inner Finally.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Raised by the connection for each info message while the handler is attached; each
		''' message adds one line.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

		#End Region


	End Class

	''' <summary>
	''' This class sits in the same namespace as API, so API's unqualified CacheExpiry call binds
	''' here. It clears the same caches in the same order, setting the flag at the same point.
	''' </summary>
	Public Class CacheExpiry
		Public Shared Sub ExpireProcessRelatedCache()

			RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
			RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
			RENNONOR.IsRefreshMenuCount = True
			RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
			RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
			RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
			RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
