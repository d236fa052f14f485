' Wraps three stored procedures for ProjectTypeExtensionType rows: a cached read, a save and a
' delete. Get first drops expired entries from the shared CacheItemList and reuses the newest
' entry whose ProjectTypeID matches. Only on a miss does it open a connection, fill a DataTable,
' cap it at MaxRows and add it to the cache. Save and Delete run their procs directly and then
' call CacheExpiry in their Finally blocks. Each method stamps RENNONOR.LastActivityDateTime,
' records database and connection failures through Finalise on the returned result, and hides the
' hourglass on exit.
Imports System.ComponentModel
Imports System.Data.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectTypeExtensionType
	''' <summary>
	''' Data Access Layer logic for the ProjectTypeExtensionType procs.
	''' </summary>
	Public Class API

		''' <summary>
		''' Connection details handed to OpenConn by every method; set once in the constructor.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Cache of query results for this instance; Get both reads and rewrites it, and only
		''' successful fetches are added.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProjectTypeExtensionType"

		''' <summary>
		''' True only when exactly one cached entry has this ID, so no entry and two entries with
		''' the same ID both give False. Get assigns IDs from DateTime.Now.Ticks when it stores a
		''' result.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In Me.CacheItemList
						Where item.CacheItemID = id).Count = 1
			End Get
		End Property


		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		Public Function [Get](Optional ByVal ProjectTypeID As Integer? = Nothing) As CacheItem

			' Starts as an empty result carrying the requested filter; its MasterData stays
			' Nothing unless a cached match replaces it, which is what the miss test below relies
			' on.
			Dim cacheItemResult As New CacheItem(ProjectTypeID)
			cacheItemResult.ProcName = "usp_GetProjectTypeExtensionType"
			cacheItemResult.RootName = "ProjectTypeExtensionType"
			cacheItemResult.RootDisplayName = "ProjectTypeExtensionType"

			Dim errMsg As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Evicts expired entries by cycling the collection once: the loop bound is read
				' only at the start, and the default ConcurrentQueue backing store is FIFO, so
				' each item is taken and, if unexpired, re-added at the back.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' For example, entries for ID 7 expiring at 10:05 and 10:20 yield the 10:20 one,
				' because the first match under GeneralHelpers.ExactMatch in this order wins.
				For Each existingCachedResult In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)  '2020-09-10 - This is important as we want to grab up the latest possible cached result for this cache.
					' Capped and uncapped entries are accepted on the same ProjectTypeID match
					' test.
					If existingCachedResult.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(existingCachedResult.ProjectTypeID, ProjectTypeID) Then Continue For
						cacheItemResult = existingCachedResult
						Exit For
					Else
						If GeneralHelpers.ExactMatch(existingCachedResult.ProjectTypeID, ProjectTypeID) Then
							cacheItemResult = existingCachedResult
							Exit For
						End If
					End If
				Next

				If cacheItemResult.MasterData Is Nothing Then
					cacheItemResult.CacheItemID = DateTime.Now.Ticks
					' Timeout, cache lifetime and row cap are looked up per proc from
					' RENNONOR.DataLayer.
					cacheItemResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetProjectTypeExtensionType)
					cacheItemResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetProjectTypeExtensionType)
					cacheItemResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetProjectTypeExtensionType)

					Dim c As New DAL.Framework.Connection
					Dim adapter As New SqlDataAdapter
					Dim dtResult As New DataTable
					Dim dbCommand As SqlCommand
					Dim startTicks As Long = DateTime.Now.Ticks

					cacheItemResult.Parameters = cacheItemResult.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is turned into an exception so it reaches the general
						' catch and is recorded by Finalise.
						If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

						dbCommand = New SqlCommand With {
						 .Connection = c.Conn,
						 .CommandType = CommandType.StoredProcedure,
						 .CommandTimeout = cacheItemResult.QueryTimeout,
						 .CommandText = cacheItemResult.ProcName
						}

						dbCommand.Parameters.AddRange(cacheItemResult.SQLParameters.ToArray)
						adapter.SelectCommand = dbCommand
						' BeginLoadData suspends notifications and constraint checks while Fill
						' loads rows; EndLoadData restores them.
						dtResult.BeginLoadData()
						adapter.Fill(dtResult)
						dtResult.EndLoadData()

						' Rows beyond MaxRows are dropped and the entry flagged; for example, with
						' MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows
						' is True.
						If dtResult.Rows.Count > cacheItemResult.MaxRows Then
							cacheItemResult.IsMaxRows = True
							dtResult = dtResult.AsEnumerable.Take(cacheItemResult.MaxRows).CopyToDataTable
						End If

						cacheItemResult.MasterData = dtResult
						' Reached only after a successful Fill, so a query that throws is never
						' cached.
						Me.CacheItemList.Add(cacheItemResult)
						cacheItemResult.Finalise(errMsg, startTicks, Nothing, Nothing, Nothing, False)

					Catch dbEx As SqlException
						cacheItemResult.Finalise(errMsg, startTicks, Nothing, Nothing, dbEx, False)

					Catch ex As Exception
						cacheItemResult.Finalise(errMsg, startTicks, Nothing, ex, Nothing, False)

					Finally
						If c IsNot Nothing Then c.CloseConn()
						c.Dispose()
						adapter.Dispose()
					End Try

					' An unsuccessful result returns here and skips the max-rows handler.
					If Not cacheItemResult.Success Then Return cacheItemResult
				End If

				' This also runs on cache hits, so a capped cached result triggers the handler on
				' every call.
				If cacheItemResult.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)
				End If

				Return cacheItemResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Save(ByVal ExtensionTypeID As Integer?, ByVal ProjectTypeExtensionTypeID As Integer?, ByVal ProjectTypeID As Integer?) As ProcResult

			Dim params As New List(Of SqlParameter)
			Dim errMsg As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				params.Add(ParameterHelper.CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ExtensionTypeID))
				' InputOutput lets the proc hand back the row's ID, which is read after execution
				' below.
				params.Add(ParameterHelper.CreateParameter("ProjectTypeExtensionTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectTypeExtensionTypeID))
				params.Add(ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))

				Dim procResult As New ProcResult With {
				   .ProcName = "usp_SaveProjectTypeExtensionType",
				   .RootName = "ProjectTypeExtensionType",
				   .Parameters = params,
				   .ProcType = Enums.ProcType.SAVE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()
				Dim conn As New DAL.Framework.Connection
				Dim dbCommand As SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					dbCommand = New SqlCommand With {
					 .Connection = conn.Conn,
					 .CommandType = CommandType.StoredProcedure,
					 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveProjectTypeExtensionType),
					 .CommandText = procResult.ProcName
					}
					dbCommand.Parameters.AddRange(params.ToArray)
					dbCommand.ExecuteNonQuery()
					' A missing ID counts as a failure: the exception is caught below and recorded
					' through Finalise.
					If dbCommand.Parameters("@ProjectTypeExtensionTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectTypeExtensionTypeID")
					procResult.ReturnValue = dbCommand.Parameters("@ProjectTypeExtensionTypeID").Value
					procResult.Finalise(errMsg, startTicks, Nothing, Nothing, Nothing, False)
				Catch dbEx As SqlException
					procResult.Finalise(errMsg, startTicks, Nothing, Nothing, dbEx, False)
				Catch ex As Exception
					procResult.Finalise(errMsg, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Related cache is expired whether the save succeeded or failed, before the
					' connection closes.
					CacheExpiry.ExpireSaveRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return procResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Delete(ByVal ProjectTypeExtensionTypeID As Integer?) As ProcResult

			Dim params As New List(Of SqlParameter)
			Dim errMsg As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Only the ID is sent; unlike Save, no output value is read back.
				params.Add(ParameterHelper.CreateParameter("ProjectTypeExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeExtensionTypeID))

				Dim procResult As New ProcResult With {
				   .ProcName = "usp_DeleteProjectTypeExtensionType",
				   .RootName = "ProjectTypeExtensionType",
				   .Parameters = params,
				   .ProcType = Enums.ProcType.DELETE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()
				Dim conn As New DAL.Framework.Connection
				Dim dbCommand As SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					dbCommand = New SqlCommand With {
					 .Connection = conn.Conn,
					 .CommandType = CommandType.StoredProcedure,
					 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteProjectTypeExtensionType),
					 .CommandText = procResult.ProcName
					}
					dbCommand.Parameters.AddRange(params.ToArray)
					dbCommand.ExecuteNonQuery()
					procResult.Finalise(errMsg, startTicks, Nothing, Nothing, Nothing, False)
				Catch dbEx As SqlException
					procResult.Finalise(errMsg, startTicks, Nothing, Nothing, dbEx, False)
				Catch ex As Exception
					procResult.Finalise(errMsg, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Related cache is expired on success and on failure alike.
					CacheExpiry.ExpireDeleteRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return procResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace
