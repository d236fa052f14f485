' Runs one permissions stored procedure that processes a SQL login agent password and reports the
' outcome through a ProcResult rather than by throwing. Execute builds the single parameter and
' opens a connection with the credentials given to the constructor. It gathers server info
' messages through Proc_InfoMessage into a buffer created on each call, then closes the connection
' and expires process-related cache. CacheItemList and CacheExists form a separate lookup keyed by
' CacheItemID.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Text

Namespace DAL.Silos.DBUser_SqlLoginAgentPassword
    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_SqlLoginAgentPassword"
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one item has the id; if an id appears twice, this reports False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
	Return (From l As Framework.CacheItem In CacheItemList Where l.CacheItemID = id).Count = 1
            End Get
        End Property

		Public Function Execute(Optional UserPassword As System.String = Nothing) As Framework.ProcResult
			Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
	Dim result As Framework.ProcResult
			Dim ConnectionString As String = Nothing
			' Stamped before any work, so failed calls still count as activity.
			Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try
				parameters.Add(Helpers.ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))

				result = New Framework.ProcResult() With {
					.ProcName = "usp_Permissions_ProcessDBUser_SqlLoginAgentPassword",
					.RootName = "DBUser_SqlLoginAgentPassword",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim CN As New Framework.Connection
				Dim CM As New Microsoft.Data.SqlClient.SqlCommand
				Dim StartTicks As Long = DateTime.Now.Ticks
				' Recreated on every call, so Information carries only this run's messages.
				_infoMessage = New StringBuilder
				Try
					' OpenConn signals failure by its return value; throwing here routes it to the
					' general Catch so it is recorded in the result.
					If Not CN.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(CN.ConnectionError)
					End If
					CM.Connection = CN.Conn
					CM.CommandType = CommandType.StoredProcedure
					CM.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_SqlLoginAgentPassword)
					CM.CommandText = result.ProcName
					CM.Parameters.AddRange(parameters.ToArray())
					
					' Attached before executing, so messages the procedure raises during the call
					' reach _infoMessage.
					AddHandler CM.Connection.InfoMessage, AddressOf Proc_InfoMessage
					CM.ExecuteNonQuery()

					If Not Common.Helpers.RENNONOR.IsWeb Then
						'Save the cache expiry date/time to the database
						Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_SqlLoginAgentPassword)
					End If
					' Each path calls Finalise once: SQL errors go in the fifth argument and other
					' errors in the fourth, so callers inspect the result instead of catching.
					result.Finalise(ConnectionString, StartTicks, Nothing, Nothing, Nothing, False)
				Catch ex As Microsoft.Data.SqlClient.SqlException
					result.Finalise(ConnectionString, StartTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(ConnectionString, StartTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs on success and failure alike: messages are attached, the handler is
					' detached, and process-related cache is expired even when the procedure
					' failed.
					result.Information = _infoMessage
					If CM.Connection IsNot Nothing Then
						RemoveHandler CM.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					CacheExpiry.ExpireProcessRelatedCache()
					If CN IsNot Nothing Then CN.CloseConn()
					CN.Dispose()
				End Try
			Finally
				' The outer Finally hides the hourglass even if building the parameter or result
				' throws.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
			Return result
		End Function
	
        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
