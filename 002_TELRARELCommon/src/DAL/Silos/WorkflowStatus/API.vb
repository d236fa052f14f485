' Wraps three stored procedures for workflow statuses: a cached read, a save and a delete. Get
' first purges expired entries from a shared thread-safe list of cached results and looks for a
' reusable entry. Only when the chosen entry has no data does it open a connection, fill a
' DataTable, cap the row count and add the entry to that list. Filtering by the requested
' arguments is then done in memory through ApplyLinq. Save and Delete each open their own
' connection, run one procedure, record the outcome on a ProcResult and then trigger cache expiry.
' Every call stamps the last-activity time and wraps its work in optional show and hide
' busy-indicator callbacks on RENNONOR.
#If Not TELRAREL_API Then
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.WorkflowStatus

	Public Class API

		''' <summary>
		''' Supplies the server, database and login used by every OpenConn call in this class.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared by all Get calls on this instance, so purge, lookup and add all work against the
		''' same thread-safe collection.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "WorkflowStatus"

		''' <summary>
		''' True only when exactly one cached item carries this ID, so an absent ID and a duplicated
		''' ID both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		'Get method(s) - used by Browse and Workflow forms
		Public Function [Get](Optional WorkflowStatusID? As Integer = Nothing, Optional IsActive As Boolean = Nothing) As CacheItem
			'Tries in-memory cache first otherwise triggers a sql connection
			'(1) Handles the SQL connection, caching and returning a filtered DataTable
			Dim ci As New CacheItem(WorkflowStatusID, IsActive)
			ci.ProcName = "usp_GetWorkflowStatus"
			ci.RootName = "WorkflowStatus"
			ci.RootDisplayName = "WorkflowStatus"

			Dim crSess As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				'Delete cache items that have expired (ie are one second or beyond "out by date")
				For n = 1 To CacheItemList.Count
					' The count is read once before the loop, so each existing item is taken once
					' and re-added only if it expires later than now. With the collection's
					' default queue ordering, re-added items go to the back and are not taken
					' again in this pass.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'check cache (try get from cache but only when the cache requirement/need is an exact match)
				For Each cachedCI In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Entries are scanned newest expiry first. A truncated entry lacks rows beyond
					' the cap, so it is reused only when both the ID and IsActive match the
					' request exactly.
					If cachedCI.IsMaxRows Then
						'Always use the most recent "max data version"
						If GeneralHelpers.ExactMatch(cachedCI.WorkflowStatusID, WorkflowStatusID) AndAlso
						   GeneralHelpers.ExactMatch(cachedCI.IsActive, IsActive) Then
							ci = cachedCI
							Exit For
						End If
					ElseIf Not cachedCI.WorkflowStatusID.HasValue OrElse GeneralHelpers.ExactMatch(cachedCI.WorkflowStatusID, WorkflowStatusID) Then
						' A full entry with no ID serves any requested ID, and one cached with
						' IsActive False serves either IsActive value. For example, a cached entry
						' (Nothing, False) answers a request for (5, True), and the narrowing
						' happens later in ApplyLinq.
						If Not cachedCI.IsActive OrElse cachedCI.IsActive = IsActive Then
							ci = cachedCI
							Exit For
						End If
					End If
				Next

				' No cached entry supplied data, so the new item gets a tick-based ID and takes
				' its timeout, expiry minutes and row cap from the DataLayer settings for this
				' procedure.
				If ci.MasterData Is Nothing Then
					ci.CacheItemID = DateTime.Now.Ticks
					ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWorkflowStatus)
					ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWorkflowStatus)
					ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWorkflowStatus)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim sda As New SqlDataAdapter
					Dim dt As New DataTable
					Dim procStartTime As Long = DateTime.Now.Ticks
					ci.Parameters = ci.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If
						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = ci.QueryTimeout,
							.CommandText = ci.ProcName
						}
						' The parameters come from the CacheItem built from the optional
						' arguments.
						cmd.Parameters.AddRange(ci.SQLParameters.ToArray) 'Adds all parameters to the SQL command object
						sda.SelectCommand = cmd
						' Loading inside BeginLoadData and EndLoadData suspends notifications and
						' constraint checks while Fill adds rows.
						dt.BeginLoadData()
						sda.Fill(dt)
						dt.EndLoadData()

						'Handle MaxRows
						If dt.Rows.Count > ci.MaxRows Then
							' For example, with MaxRows 500 and 620 rows returned, the flag is set
							' and only the first 500 rows are kept, which limits how this entry
							' can be reused by later lookups.
							ci.IsMaxRows = True
							dt = dt.AsEnumerable().Take(ci.MaxRows).CopyToDataTable()
						End If

						ci.MasterData = dt
						' The item is cached only after a successful fill, because any exception
						' skips straight to the Catch blocks.
						CacheItemList.Add(ci)
						ci.Finalise(crSess, procStartTime)
					Catch ex As SqlException	'Catches sql specific errors
						ci.Finalise(crSess, procStartTime,,, ex)
					Catch ex As Exception       'Catches all errors
						ci.Finalise(crSess, procStartTime,, ex)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						sda.Dispose()
					End Try

					' A failed item is returned as is, with no max-rows notice and no filtering.
					If Not ci.Success Then
						Return ci
					End If
				End If

				' The truncation callback fires for cached hits as well as fresh loads.
				If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

				'(2) Do the LINQ
				Return ci.ApplyLinq(WorkflowStatusID, IsActive)
			Finally
				' Runs on every exit path, including the early return after a failure.
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
		End Function

		'Save method - used only by Workflow forms
		Public Function Save(IsComplete As Boolean, IsInHouse As Boolean, WorkflowStatusID? As Integer, WorkflowStatusName As String, SortOrder? As Integer, IsActive As Boolean, IsWorkable As Boolean) As ProcResult
			Dim spp As New List(Of SqlParameter)
			Dim crSess As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				spp.Add(ParameterHelper.CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete))
				spp.Add(ParameterHelper.CreateParameter("IsInHouse", SqlDbType.Bit, ParameterDirection.Input, IsInHouse))
				' Declared as InputOutput so the procedure can write back the ID, which is read
				' after ExecuteNonQuery.
				spp.Add(ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.InputOutput, WorkflowStatusID))
				spp.Add(ParameterHelper.CreateParameter("WorkflowStatusName", SqlDbType.VarChar, ParameterDirection.Input, WorkflowStatusName))
				spp.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
				spp.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				spp.Add(ParameterHelper.CreateParameter("IsWorkable", SqlDbType.Bit, ParameterDirection.Input, IsWorkable))

				Dim pr As New ProcResult With {.ProcName = "usp_SaveWorkflowStatus", .RootName = "WorkflowStatus", .Parameters = spp, .ProcType = ProcType.SAVE}

				RENNONOR.ShowDALHourGlass?.Invoke
				Dim conn As New Connection
				Dim sc As SqlCommand
				Dim procStartTime As Long = DateTime.Now.Ticks
				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					sc = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveWorkflowStatus),
						.CommandText = pr.ProcName
					}
					sc.Parameters.AddRange(spp.ToArray)  'Adds all parameters to the SQL command object
					sc.ExecuteNonQuery()                'Run the stored procedure. NOTE: ExecuteReader = for objects, ExecuteNonQuery = for inserts etc.

					'Get output parameters
					If sc.Parameters("@WorkflowStatusID").Value Is DBNull.Value Then
						' A missing ID is turned into a general exception, so the general Catch
						' records it on the ProcResult instead of letting it escape.
						Throw New Exception("No value was returned for WorkflowStatusID")
					Else
						' The saved row's ID is handed back to the caller through ReturnValue.
						pr.ReturnValue = sc.Parameters("@WorkflowStatusID").Value
					End If
					pr.Finalise(crSess, procStartTime)
				Catch ex As SqlException		'Catches sql specific errors
					pr.Finalise(crSess, procStartTime,,, ex)
				Catch ex As Exception           'Catches all errors
					pr.Finalise(crSess, procStartTime,, ex)
				Finally
					'Tidy up
					CacheExpiry.ExpireSaveRelatedCache
					' The cache expiry call above sits in Finally, so related cache entries are
					' expired whether the save succeeded or failed.
					conn?.CloseConn()
					conn.Dispose()
				End Try
				' Errors are carried on the ProcResult by Finalise rather than rethrown, so
				' callers must inspect it.
				Return pr
			Finally
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
		End Function

		'Delete method 
		Public Function Delete(WorkflowStatusID? As Integer) As ProcResult
			Dim spp As New List(Of SqlParameter)
			Dim crSess As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				spp.Add(ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, WorkflowStatusID))

				Dim pr As New ProcResult With {.ProcName = "usp_DeleteWorkflowStatus", .RootName = "WorkflowStatus", .Parameters = spp, .ProcType = ProcType.DELETE}

				RENNONOR.ShowDALHourGlass?.Invoke
				Dim conn As New Connection
				Dim sc As SqlCommand
				Dim procStartTime As Long = DateTime.Now.Ticks
				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					sc = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteWorkflowStatus),
						.CommandText = pr.ProcName
					}
					sc.Parameters.AddRange(spp.ToArray)  'Adds all parameters to the SQL command object
					sc.ExecuteNonQuery()                'Run the stored procedure. NOTE: ExecuteReader = for objects, ExecuteNonQuery = for inserts etc.
					pr.Finalise(crSess, procStartTime)
				Catch ex As SqlException		'Catches sql specific errors
					pr.Finalise(crSess, procStartTime,,, ex)
				Catch ex As Exception           'Catches all errors
					pr.Finalise(crSess, procStartTime,, ex)
				Finally
					'Tidy up
					CacheExpiry.ExpireDeleteRelatedCache
					' As in Save, related cache entries are expired even when the delete fails.
					conn?.CloseConn()
					conn.Dispose()
				End Try
				' The delete reads no output parameter, so only the outcome recorded by Finalise
				' comes back.
				Return pr
			Finally
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
		End Function

	End Class

End Namespace
#End If
