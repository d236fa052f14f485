' Runs usp_ProcessProjectQuality_NotRequired for one ProjectQualityID and passes Undo as a bit
' parameter, reporting the outcome as a ProcResult. Execute opens a connection with the
' constructor's credentials and runs the procedure as a non-query. While it runs, Proc_InfoMessage
' appends each server info message to _infoMessage, which is then copied to the result's
' Information. After every attempt, whether it succeeds or fails, process-related caches are
' expired.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectQuality_NotRequired

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Reset at the start of each Execute, so Information holds only that run's messages.
		''' </summary>
		Private _infoMessage As StringBuilder
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProjectQuality_NotRequired"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(Optional ProjectQualityID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim RemoteUserID As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				parameters.Add(ParameterHelper.CreateParameter("ProjectQualityID", SqlDbType.Int, ParameterDirection.Input, ProjectQualityID))
				parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
				Dim proc = New ProcResult With {.ProcName = "usp_ProcessProjectQuality_NotRequired",
												.RootName = "ProjectQuality_NotRequired",
												.Parameters = parameters,
												.ProcType = Constants.Enums.ProcType.PROCESS}


				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim DB As New Connection
				Dim Cmd As New SqlCommand
				Dim LogEventID As Long = DateTime.Now.Ticks

				_infoMessage = New StringBuilder
				Try
					If Not DB.OpenConn(_appDbCredentials.Server,
									   _appDbCredentials.Database,
									   _appDbCredentials.UserName,
									   _appDbCredentials.Password) Then Throw New Exception(DB.ConnectionError)

					With Cmd
						.Connection = DB.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProjectQuality_NotRequired)
						.CommandText = proc.ProcName
						.Parameters.AddRange(parameters.ToArray)
					End With

					' Attached just before execution so that messages the procedure prints during
					' the run are captured.
					AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					Cmd.ExecuteNonQuery()

					proc.Finalise(RemoteUserID, LogEventID)

				Catch ex As SqlException
					proc.Finalise(RemoteUserID, LogEventID, sqlex:=ex)
				Catch ex As Exception
					proc.Finalise(RemoteUserID, LogEventID, vbex:=ex)
				Finally
					proc.Information = _infoMessage
					' Guarded because a failed OpenConn throws before Connection is set, leaving
					' it Nothing.
					If Cmd.Connection IsNot Nothing Then RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					' In Finally, so caches are expired whatever the outcome, even after a failed
					' open.
					CacheExpiry.ExpireProcessRelatedCache()
					If DB IsNot Nothing Then DB.CloseConn()
					DB.Dispose()
				End Try
				' Exceptions from opening or executing are caught above and handed to Finalise, so
				' they are not rethrown from here.
				Return proc

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
	End Class
End Namespace
