' Runs the usp_ProcessTaxFBAR_CalcTotals stored procedure with TaxFBARID and WebUID, and reports
' the outcome in a ProcResult. When a WebUID is supplied, three checks must pass in order before
' the procedure runs: a user lookup, a role full-access check and a row-security check. Any
' failure returns early with a message. Server info messages are collected through
' Proc_InfoMessage into a StringBuilder field that each execution resets. Process-related cache is
' expired after every execution attempt, and the hourglass shown before execution is hidden on all
' exit paths.
Imports System.Text
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxFBAR
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxFBAR_CalcTotals
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' A new builder is created at each execution, and it is handed to result.Information when the
	''' execution finishes.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
	Friend Property CacheName As String = "TaxFBAR_CalcTotals"

	''' <summary>
	''' True only when exactly one cached item has this ID, so both zero matches and duplicate
	''' matches give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' ClientID is used only by the row-security check; it is not passed to the procedure.
	''' </summary>
	Public Function Execute(Optional TaxFBARID As Integer? = Nothing,
													Optional WebUID As Integer? = Nothing,
													Optional ClientID As Integer? = Nothing) As ProcResult
		' Declare a parameters list instance
		Dim params As New List(Of SqlParameter)
		Dim userName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Add parameters to the list
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxFBARID", SqlDbType.Int, ParameterDirection.Input, TaxFBARID))
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

			' Instantiate the result object and set the calling parameters
			Dim result = New Framework.ProcResult With {
				.ProcName = "usp_ProcessTaxFBAR_CalcTotals",
				.RootName = "TaxFBAR_CalcTotals",
				.Parameters = params,
				.ProcType = Enums.ProcType.PROCESS
			}
			' Do security/permission checks
			If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
				' When row security is on, a call without a WebUID returns here without opening a
				' connection or running the procedure.
				result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return result
			End If

			If WebUID.HasValue Then
				' Firstly instruct web related calls to check user security, i.e. do a User refresh
				Dim cacheItemResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If Not cacheItemResult.Success Then
					result.Finalise(userName, Nothing, cacheItemResult.ExtendedErrorMessage)
					Return result
				End If
				' Rows(0) assumes that a successful user lookup returned at least one row; its
				' role ID is read for the next check.
				userName = cacheItemResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				cacheItemResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheItemResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
				If Not cacheItemResult.Success Then
					result.Finalise(userName, Nothing, cacheItemResult.ExtendedErrorMessage)
					Return result
				End If
				' An empty result from the full-access check means the role lacks permission, and
				' the procedure is not run.
				If GeneralHelpers.IsEmpty(cacheItemResult.Data) Then
					result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data")
					Return result
				End If
				cacheItemResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
				If Not cacheItemResult.Success Then
					result.Finalise(userName, Nothing, cacheItemResult.ExtendedErrorMessage)
					Return result
				End If
				If GeneralHelpers.IsEmpty(cacheItemResult.Data) Then
					result.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data")
					Return result
				End If
			End If
			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn = New DAL.Framework.Connection
			Dim cmd = New SqlCommand
			' The start time is passed to Finalise on the success path and on both failure paths.
			Dim startTicks = DateTime.Now.Ticks
			_infoMessage = New StringBuilder()
			Try
				' Open database connection
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessTaxFBAR_CalcTotals)
				cmd.CommandText = result.ProcName

				' Load parameters
				cmd.Parameters.AddRange(params.ToArray)

				' Execute SQL command
				' Messages from the procedure are collected here and returned in
				' result.Information. The handler is removed in the Finally block on every path.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery()
				' The web cache expiry record is saved only when the code is not running as web,
				' and only after the procedure succeeds.
				If Not RENNONOR.IsWeb Then
					RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessTaxFBAR_CalcTotals)
				End If
				result.Finalise(userName, startTicks)
			Catch sqlEx As SqlException
				' SQL errors and other exceptions are passed to Finalise in different argument
				' positions.
				result.Finalise(userName, startTicks, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				result.Finalise(userName, startTicks, Nothing, ex)
			Finally
				' Collected messages are attached even when the procedure failed.
				result.Information = _infoMessage
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Cache expiry and connection cleanup run whether or not the procedure succeeded.
				CacheExpiry.ExpireProcessRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try
			Return result
		Finally
			' This outer Finally also runs on the early security returns, before the hourglass was
			' shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' Appends each server message on its own line to the builder for the current execution.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace
