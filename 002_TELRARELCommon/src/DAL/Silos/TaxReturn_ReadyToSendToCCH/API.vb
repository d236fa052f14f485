Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_ReadyToSendToCCH


#Region "Silo API"
	''' <summary>
	''' Loads tax returns ready to send into an in-memory cache and runs the processing procedure
	''' for them.
	''' </summary>
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Private _infoMessage As Text.StringBuilder

#Region "In-memory cache"
		''' <summary>
		''' Stores a copy of the relevant query data in memory to recreate a DataTable when called
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxReturn_ReadyToSendToCCH"

		''' <summary>
		''' Indexes an In-memory cache item by ID
		''' </summary>
		''' <param name="id"></param>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID; duplicates give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region
#Region "Constructor"
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region
#Region "Methods"
			''' <summary>
		''' Populates the relevant data
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function [Get]() As CacheItem
			Dim returnItem As New CacheItem
			returnItem.ProcName = "usp_GetTaxReturn_ReadyToSendToCCH"
			returnItem.RootName = "TaxReturn_ReadyToSendToCCH"
			returnItem.RootDisplayName = "TDO"
			'Remove items from the cache which have expired
			Dim newItem As String = Nothing

			Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				'See if data has been cached for the requested fields and retrieve this
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					' Get takes no criteria, so any cached item can serve the request. The one
					' expiring last is used.
					returnItem = item
					Exit For
				Next

				' MasterData is still Nothing only when no cached item was found, so the database
				' is queried.
				If returnItem.MasterData Is Nothing Then
					'Generate a 'data' unique ID.
					returnItem.CacheItemID = DateTime.Now.Ticks
					returnItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(CacheKey.ReportData)
					returnItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(CacheKey.ReportData)
					returnItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(CacheKey.ReportData)

					'Create objects for database access
					Dim conn As New Framework.Connection
					Dim cmd As SqlCommand
					Dim adp As New SqlDataAdapter
					Dim fillTable As New DataTable
					' Start time passed to Finalise for timing.
					Dim beginStamp As Long = DateTime.Now.Ticks

					'Specify the return data paramter and populate the return data.
					returnItem.Parameters = returnItem.SQLParameters
					Try

						Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						'Open a connection to the database server
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						'Construct the SQL Command and set the parameters
						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = returnItem.QueryTimeout,
							.CommandText = returnItem.ProcName
						}
						' Reading SQLParameters again builds a new list rather than reusing the
						' one stored in Parameters.
						cmd.Parameters.AddRange(returnItem.SQLParameters.ToArray())

						'Copy the resultset to the DataAdapter
						adp.SelectCommand = cmd
						' Notifications, index maintenance and constraint checks are suspended
						' during the fill and restored by EndLoadData.
						fillTable.BeginLoadData()
						adp.Fill(fillTable)
						fillTable.EndLoadData()
						'check if the resultset is 'max rows returned'
						Dim intRows As Integer = fillTable.Rows.Count
						' Every row is fetched first, then trimmed. For example, with MaxRows 500
						' and 620 rows returned, IsMaxRows becomes True and the first 500 rows are
						' kept.
						If intRows > returnItem.MaxRows Then
							returnItem.IsMaxRows = True
							fillTable = fillTable.AsEnumerable.Take(returnItem.MaxRows).CopyToDataTable
						End If

						' The item is cached only after a complete fill, so a failed query is
						' never added to the cache.
						returnItem.MasterData = fillTable

						'Add a reference to the cache
						CacheItemList.Add(returnItem)

						'if successful finalise the item 
						returnItem.Finalise(newItem, beginStamp)
					Catch ex As SqlException
						'if failed, unsuccesful finalise the item 
						returnItem.Finalise(newItem, beginStamp, , , ex)
					Catch ex As Exception
						'if failed, unsuccesful finalise the item 
						returnItem.Finalise(newItem, beginStamp, , ex)
					Finally
						'Tidy up
						If Not conn Is Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						adp.Dispose()
					End Try
					' A failed item returns before the max-rows handler runs. The outer Finally
					' still hides the hourglass.
					If Not returnItem.Success Then
						Return returnItem
					End If
				End If

				If returnItem.IsMaxRows Then
					' Runs for cache hits too, because IsMaxRows is stored on the cached item.
					Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(returnItem)
				End If
				Return returnItem
			Finally
				' Runs on every path, including early returns and exceptions.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Performs the relevant processes to meet the business requirement
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Execute(Optional TaxReturnID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim newItem As String = Nothing

			Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				'Specify the parameters
				parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				' Returns a result object describing the run; failures are recorded through
				' Finalise instead of being thrown.
				Dim results As New ProcResult With {
					.ProcName = "usp_ProcessTaxReturn_ReadyToSendToCCH",
					.RootName = "TaxReturn_ReadyToSendToCCH",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim conn As New Framework.Connection
				Dim cmd As New SqlCommand
				Dim beginStamp As Long = DateTime.Now.Ticks
				' A new builder is created before the run and passed to Information in
				' Finally, so messages gathered before a failure still reach the caller.
				_infoMessage = New Text.StringBuilder
				'Set the parameters
				Try
					'Open a connection to the database server
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					'Set the parameters
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(CacheKey.ExecuteProc)
					cmd.CommandText = results.ProcName

					cmd.Parameters.AddRange(parameters.ToArray())
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()

					' Only non-web callers save the ExecuteProc cache expiry.
					If Not Common.Helpers.RENNONOR.IsWeb Then
						Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(CacheKey.ExecuteProc)
					End If
					'if successful finalise the item 
					results.Finalise(newItem, beginStamp)
				Catch ex As SqlException
					'if failed, unsuccesful finalise the item 
					results.Finalise(newItem, beginStamp, , , ex)
				Catch ex As Exception
					'if failed, unsuccesful finalise the item 
					results.Finalise(newItem, beginStamp, , ex)
				Finally
					results.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then
						' Detached so the connection's event no longer references this instance.
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					'Expire related cache
					CacheExpiry.ExpireProcessRelatedCache()
					If Not conn Is Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try
				Return results
			Finally
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
		''' <summary>
		''' SqlClient raises this for informational messages, such as PRINT output, sent on the
		''' connection while the procedure runs.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
#End Region

	End Class
End Namespace
#End Region
