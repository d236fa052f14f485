' Runs the two-factor access code request stored procedure for one user and reports the outcome as
' a ProcResult. Execute builds the DBUserID parameter, opens a connection and listens for server
' info messages while the procedure runs. It then attaches the collected messages to the result.
' On both success and failure it removes the listener, calls
' CacheExpiry.ExpireProcessRelatedCache, closes the connection and hides the hourglass.
Imports Microsoft.Data

Namespace DAL.Silos.DBUser_TwoFactorAccessCodeRequest
	Public Class API

#Region " Variables "

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
		''' <summary>
		''' Collects info messages for the current Execute call; it is reset at each call and shared
		''' by all calls on this instance.
		''' </summary>
		Private _infoMessage As Text.StringBuilder

#End Region

#Region " Properties "

		Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "DBUser_TwoFactorAccessCodeRequest"

		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region " Public Methods "

		''' <summary>
		''' Errors are not thrown to the caller; SQL exceptions and other exceptions are passed to
		''' Finalise in separate argument slots.
		''' </summary>
		Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As Framework.ProcResult
			Dim cmdParams As New List(Of SqlClient.SqlParameter)
			Dim ErrorMessage As String = Nothing
			Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Dim ProcResult As Framework.ProcResult

			Try
				cmdParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

				ProcResult = New Framework.ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest", .RootName = "DBUser_TwoFactorAccessCodeRequest", .Parameters = cmdParams, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}
				Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection
				Dim cmd As New SqlClient.SqlCommand
				Dim refTicks As Long = Date.Now.Ticks
				_infoMessage = New Text.StringBuilder

				Try
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest)
					cmd.CommandText = ProcResult.ProcName
					cmd.Parameters.AddRange(cmdParams.ToArray())

					' Hooked before execution so informational messages raised by the procedure
					' reach Proc_InfoMessage.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()

					' Only the desktop side records the cache expiry for this procedure; web
					' callers skip it.
					If Common.Helpers.RENNONOR.IsWeb = False Then
						Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest)
					End If

					ProcResult.Finalise(ErrorMessage, refTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					ProcResult.Finalise(ErrorMessage, refTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					ProcResult.Finalise(ErrorMessage, refTicks, Nothing, ex, Nothing, False)
				Finally
					ProcResult.Information = _infoMessage
					' cmd.Connection is still Nothing when OpenConn failed before it was assigned,
					' so the handler is removed only once it was attached.
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return ProcResult

			Finally
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

#Region " Private Methods "

		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region

	End Class
End Namespace
