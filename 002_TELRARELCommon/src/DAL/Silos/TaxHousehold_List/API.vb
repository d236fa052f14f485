Imports Microsoft.Data

Namespace DAL.Silos.TaxHousehold_List

	''' <summary>
	''' Loads the household members of a tax return and keeps the results in this instance's
	''' in-memory cache.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		''' <summary>
		''' BlockingCollection allows Add and TryTake from several threads at once.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxHousehold_List"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True only when exactly one entry has this ID. IDs are Date.Now.Ticks taken when the
		''' entry was loaded.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](
			Optional TaxReturnID As Integer? = Nothing
		) As CacheItem

			' Load in-mem cache item if it exists
			Dim cacheItem As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxHousehold_List", .RootName = "TaxHousehold_List", .RootDisplayName = "TaxHousehold_List"}

			Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				' Remove expired entries
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Perform fast mem-based search

				' Is cache hit ?
				For Each item In (From it In CacheItemList Order By it.ExpiryDateTime Descending)
					' Newest entries are checked first. A match is returned even when it was
					' truncated to MaxRows; the max-rows handler below is then run again.
					If item.IsMaxRows Then
						If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							cacheItem = item ' Cache hit. Calling function will decide if it is applicable and maxrows
							Exit For
						Else
							Continue For ' maxrows break exists. Check for a standard break
						End If
					Else
						If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							cacheItem = item ' Cache hit - up to and including this item
							Exit For
						Else
							Continue For
						End If
					End If
				Next

				' MasterData is Nothing only for the new item built above. Any cache hit skips the
				' database.
				If cacheItem.MasterData Is Nothing Then

					' Note: we have to hit db

					cacheItem.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row limit are read per silo on every miss, so changed
					' settings apply to the next load.
					cacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(EnumSilos.TaxHousehold_List)
					cacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(EnumSilos.TaxHousehold_List)
					cacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(EnumSilos.TaxHousehold_List)

					' The start time is taken before connecting, so the elapsed time reported by
					' Finalise includes opening the connection.
					Dim conn As New Framework.Connection, cmd As SqlClient.SqlCommand, da As New SqlClient.SqlDataAdapter, dT As New DataTable,
						DALStartTime As Long = Date.Now.Ticks

					cacheItem.Parameters = cacheItem.SQLParameters

					Try

						Helpers.RENNONOR.ShowDALHourGlass?.Invoke

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

						cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure,
							.CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
						cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
						da.SelectCommand = cmd
						' BeginLoadData turns off notifications and constraint checks during Fill.
						' EndLoadData turns them back on.
						dT.BeginLoadData()
						da.Fill(dT)
						dT.EndLoadData()

						' Maxrows

						' peform maxrow checking

						Dim recordCount As Integer = dT.Rows.Count

						' With no MaxRows value the comparison is not True and nothing is cut.
						' Example: MaxRows 500 and 650 rows keeps the first 500 and sets
						' IsMaxRows.
						If recordCount > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							dT = dT.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
						End If

						cacheItem.MasterData = dT

						' Add to memory

						CacheItemList.Add(cacheItem)

						' Complete

						cacheItem.Finalise(Nothing, DALStartTime)

					Catch ex As SqlClient.SqlException
						' An exception raised before Add keeps the entry out of the cache. SQL
						' errors go to a separate Finalise argument.
						cacheItem.Finalise(Nothing, DALStartTime, , , ex)
					Catch ex As Exception
						cacheItem.Finalise(Nothing, DALStartTime, , ex)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose() ' Note that dispose checks for oConn Nothing and Closed before Disposing
						da.Dispose()
					End Try

					' A failed load is returned as it is, and the max-rows handler is not called.
					If Not cacheItem.Success Then
						Return cacheItem
					End If

				End If

				If cacheItem.IsMaxRows Then ' NB: resides outside of cache load condition, as is not always executed
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				Return cacheItem

			Finally

				' This runs on every exit, including returns and errors, so the hourglass shown
				' during a load is always hidden.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke

			End Try

		End Function

	End Class

End Namespace
