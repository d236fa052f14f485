' Reads, saves and deletes job title groups through stored procedures, keeping read results in an
' in-memory, thread-safe cache per API instance. Get drops expired entries from CacheItemList,
' reuses the entry with the latest expiry if there is one, and otherwise runs
' usp_GetJobTitleGroup, truncates to the configured row limit and adds the new entry. Save and
' Delete run their procedures on a new connection and call the matching CacheExpiry method in
' Finally whatever the outcome. Errors during the database calls are recorded on the result
' through Finalise rather than thrown.
Namespace DAL.Silos.JobTitleGroup

	Public Class API

#Region "Cache"

		''' <summary>
		''' Connection details used by every procedure call on this instance; set once in the
		''' constructor.
		''' </summary>
		Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Shared by all Get calls on this instance; BlockingCollection lets several threads take
		''' and add entries at once.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "JobTitleGroup"
		''' <summary>
		''' True only when exactly one entry has the given ID; IDs are tick counts taken at load
		''' time.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Methods"

		Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		''' <summary>
		''' Returns the whole JobTitleGroup list with no filter, so any unexpired cached entry
		''' satisfies a request.
		''' </summary>
		Public Function [Get]() As CacheItem

			' Replaced by a cached entry if one is found below; otherwise filled from the database
			' and added to the cache.
			Dim currentCacheItem As New CacheItem
			currentCacheItem.ProcName = "usp_GetJobTitleGroup"
			currentCacheItem.RootName = "JobTitleGroup"
			currentCacheItem.RootDisplayName = "JobTitleGroup"
			Dim CompositeUsername As String = Nothing

			''' used to check if Job can be forcibly closed
			Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try

				''' ensure we are dealing with the latest cache list before doing any look ups
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
				Next

				''' loop through available cached items until we find a match.
				For Each item In (From i In Me.CacheItemList Order By i.ExpiryDateTime Descending)
					currentCacheItem = item
					Exit For
				Next

				''' if we didn't find one then get one from the server
				If currentCacheItem.MasterData Is Nothing Then
					' The load time in ticks becomes the entry ID that CacheExists checks.
					currentCacheItem.CacheItemID = Date.Now.Ticks
					currentCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobTitleGroup)
					currentCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobTitleGroup)
					' Per-procedure settings from the data layer; MaxRows caps how many rows are
					' kept in the entry.
					currentCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobTitleGroup)

					Dim currentCon As New TELRAREL.Common.DAL.Framework.Connection
					Dim Cmd As SqlClient.SqlCommand
					Dim Adapter As New SqlClient.SqlDataAdapter
					Dim masterData As New DataTable
					Dim startTics As Long = Date.Now.Ticks
					currentCacheItem.Parameters = currentCacheItem.SQLParameters

					Try
						' The hourglass callback is optional and skipped when no handler is set;
						' the hide call is in the outer Finally.
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						' OpenConn reports failure by return value; throwing here sends it to the
						' general Catch so it is recorded on the item.
						If Not currentCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New System.Exception(currentCon.ConnectionError)
						End If
						Cmd = New SqlClient.SqlCommand
						Cmd.Connection = currentCon.Conn
						Cmd.CommandType = CommandType.StoredProcedure
						Cmd.CommandTimeout = currentCacheItem.QueryTimeout
						Cmd.CommandText = currentCacheItem.ProcName
						Cmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

						Adapter.SelectCommand = Cmd

						masterData.BeginLoadData()
						Adapter.Fill(masterData)
						masterData.EndLoadData()
						Dim numberOfRows As Integer = masterData.Rows.Count
						' With MaxRows 500 and 620 rows returned, the first 500 are kept and
						' IsMaxRows is set so the handler below can warn the caller.
						If numberOfRows > currentCacheItem.MaxRows Then
							currentCacheItem.IsMaxRows = True
							masterData = masterData.AsEnumerable.Take(currentCacheItem.MaxRows).CopyToDataTable
						End If
						''' ensure full cache list is refreshed before adding new data
						currentCacheItem.MasterData = masterData
						' The entry is added only after a successful fill, so a failed load is
						' returned without being cached.
						Me.CacheItemList.Add(currentCacheItem)
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, Nothing, Nothing, False)
					Catch ex As SqlClient.SqlException
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, Nothing, ex, False)
					Catch ex As System.Exception
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, ex, Nothing, False)
					Finally
						' Closes and disposes the connection and adapter on every path, including
						' a failed open.
						If currentCon IsNot Nothing Then
							currentCon.CloseConn()
						End If
						currentCon.Dispose()
						Adapter.Dispose()
					End Try
					' A failed load returns before the max-rows callback, so that handler only
					' sees items that loaded.
					If Not currentCacheItem.Success Then
						Return currentCacheItem
					End If
				End If

				' Fires for cached entries that were truncated when loaded, not only for fresh
				' loads.
				If currentCacheItem.IsMaxRows Then
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)
				End If

				' Returns the cached instance itself, so changes the caller makes to it are seen
				' by later Get calls until it expires.
				Return currentCacheItem
			Finally
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' JobTitleGroupID is sent as InputOutput and its output value becomes ReturnValue, so the
		''' result carries the ID the procedure reports back.
		''' </summary>
		Public Function Save(JobTitleGroupID? As Integer, JobTitleGroupName As String) As Framework.ProcResult
			'''call this to invalidate related cache

			Dim SQLParameters As New List(Of SqlClient.SqlParameter)
			Dim CompositeUsername As String = Nothing

			''' used to check if Job can be forcibly closed
			Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try

				SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.InputOutput, JobTitleGroupID))
				SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobTitleGroupName", SqlDbType.VarChar, ParameterDirection.Input, JobTitleGroupName))

				Dim cmdResult As New Framework.ProcResult With {
					.ProcName = "usp_SaveJobTitleGroup",
					.RootName = "JobTitleGroup",
					.Parameters = SQLParameters,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

				Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim currentCon As New Framework.Connection
				Dim Cmd As SqlClient.SqlCommand
				Dim startTics As Long = Date.Now.Ticks

				Try
					If Not currentCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New System.Exception(currentCon.ConnectionError)
					End If
					Cmd = New SqlClient.SqlCommand
					Cmd.Connection = currentCon.Conn
					Cmd.CommandType = CommandType.StoredProcedure
					Cmd.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobTitleGroup)
					Cmd.CommandText = cmdResult.ProcName
					Cmd.Parameters.AddRange(SQLParameters.ToArray)
					Cmd.ExecuteNonQuery()

					' A DBNull output counts as a failure even though the procedure ran, so
					' ReturnValue is set only with a real value.
					If Cmd.Parameters("@JobTitleGroupID").Value Is System.DBNull.Value Then
						Throw New System.Exception("No value was returned for JobTitleGroupID")
					End If
					cmdResult.ReturnValue = Cmd.Parameters("@JobTitleGroupID").Value
					cmdResult.Finalise(CompositeUsername, startTics, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					cmdResult.Finalise(CompositeUsername, startTics, Nothing, Nothing, ex, False)
				Catch ex As System.Exception
					cmdResult.Finalise(CompositeUsername, startTics, Nothing, ex, Nothing, False)
				Finally
					' Runs in Finally, so related cache is expired even when the save failed or
					' the connection could not open.
					CacheExpiry.ExpireSaveRelatedCache()
					If currentCon IsNot Nothing Then
						currentCon.CloseConn()
					End If
					currentCon.Dispose()
				End Try
				' The ProcResult is returned in all outcomes; callers read the result after
				' Finalise instead of catching exceptions.
				Return cmdResult

			Finally
				' Hides the hourglass even when parameter creation failed before it was shown.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Deletes by ID; unlike Save there is no output parameter, so ReturnValue is left unset
		''' and success only means the call did not throw.
		''' </summary>
		Public Function Delete(JobTitleGroupID? As Integer) As Framework.ProcResult
			'''call this to invalidate related cache

			Dim SQLParameters As New List(Of SqlClient.SqlParameter)
			Dim CompositeUsername As String = Nothing

			''' used to check if Job can be forcibly closed
			Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try

				SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID))

				Dim cmdResult As New Framework.ProcResult With {
					.ProcName = "usp_DeleteJobTitleGroup",
					.RootName = "JobTitleGroup",
					.Parameters = SQLParameters,
					.ProcType = Constants.Enums.ProcType.DELETE
				}

				Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim currentCon As New Framework.Connection
				Dim Cmd As SqlClient.SqlCommand
				Dim startTics As Long = Date.Now.Ticks

				Try
					If Not currentCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New System.Exception(currentCon.ConnectionError)
					End If
					Cmd = New SqlClient.SqlCommand
					Cmd.Connection = currentCon.Conn
					Cmd.CommandType = CommandType.StoredProcedure
					Cmd.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobTitleGroup)
					Cmd.CommandText = cmdResult.ProcName
					Cmd.Parameters.AddRange(SQLParameters.ToArray)
					Cmd.ExecuteNonQuery()

					cmdResult.Finalise(CompositeUsername, startTics, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					cmdResult.Finalise(CompositeUsername, startTics, Nothing, Nothing, ex, False)
				Catch ex As System.Exception
					cmdResult.Finalise(CompositeUsername, startTics, Nothing, ex, Nothing, False)
				Finally
					' As in Save, related cache is expired whether or not the delete succeeded.
					CacheExpiry.ExpireDeleteRelatedCache()
					If currentCon IsNot Nothing Then
						currentCon.CloseConn()
					End If
					currentCon.Dispose()
				End Try

				Return cmdResult

			Finally
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function
#End Region

	End Class
End Namespace
