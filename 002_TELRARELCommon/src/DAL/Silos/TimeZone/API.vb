' Serves the TimeZone lookup table from a per-instance in-memory cache, and calls the
' usp_GetTimeZone stored procedure when the cache holds no loaded data. Get first purges expired
' entries from CacheItemList, then reuses the entry with the latest expiry. On a miss it reads the
' query timeout, expiry minutes and row limit for the procedure, fills a DataTable over a new
' connection, trims it to the row limit and caches it. Finalise records the outcome, and the
' RENNONOR hooks are raised around the work.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TimeZone
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TimeZone"

	''' <summary>
	''' True only when exactly one cached entry carries the given ID, so zero matches and duplicate
	''' matches both give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get]() As CacheItem
		Dim oReturn As New CacheItem
		oReturn.ProcName = "usp_GetTimeZone"
		oReturn.RootName = "TimeZone"
		oReturn.RootDisplayName = "TimeZone"
		Dim sUser As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' Count is read once, so each current entry is taken once and put back only if it has
			' not expired; expired entries are dropped from the cache.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

			' Picks the entry with the latest expiry; when the cache is empty, oReturn stays the
			' new item built above.
			For Each oCacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
				oReturn = oCacheItem
				Exit For
			Next

			If oReturn.MasterData Is Nothing Then
				oReturn.CacheItemID = DateTime.Now.Ticks
				oReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimeZone)
				oReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimeZone)
				oReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimeZone)

				Dim oDBConn As Framework.Connection = New Framework.Connection
				Dim oSQLCommand As SqlCommand
				Dim oSQLDataAdaptor As New SqlDataAdapter
				Dim oDataTable As New DataTable
				Dim lSQLStartTimeTicks As Long = DateTime.Now.Ticks

				oReturn.Parameters = oReturn.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					'Get the data from the database
					If Not oDBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oDBConn.ConnectionError)

					oSQLCommand = New SqlCommand With {.Connection = oDBConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oReturn.QueryTimeout, .CommandText = oReturn.ProcName}
					oSQLCommand.Parameters.AddRange(oReturn.SQLParameters.ToArray)
					oSQLDataAdaptor.SelectCommand = oSQLCommand
					oDataTable.BeginLoadData()
					oSQLDataAdaptor.Fill(oDataTable)
					oDataTable.EndLoadData()

					' For example, a MaxRows of 500 with 620 rows returned sets IsMaxRows and
					' keeps the first 500 rows.
					If oDataTable.Rows.Count > oReturn.MaxRows Then
						oReturn.IsMaxRows = True
						oDataTable = (From row As DataRow In oDataTable Take oReturn.MaxRows).CopyToDataTable
					End If

					oReturn.MasterData = oDataTable

					CacheItemList.Add(oReturn)

					oReturn.Finalise(sUser, lSQLStartTimeTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					oReturn.Finalise(sUser, lSQLStartTimeTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					oReturn.Finalise(sUser, lSQLStartTimeTicks, Nothing, ex, Nothing, False)
				Finally
					If oDBConn IsNot Nothing Then
						oDBConn.CloseConn()
					End If
					oDBConn.Dispose()
					oSQLDataAdaptor.Dispose()
				End Try

				' On failure the item is returned before the max-rows handler runs.
				If oReturn.Success = False Then Return oReturn
			End If

			If oReturn.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(oReturn)
			End If

			Return oReturn
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace
