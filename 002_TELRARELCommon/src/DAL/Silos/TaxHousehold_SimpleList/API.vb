' Serves TaxHousehold_SimpleList rows for a tax return through an in-memory cache held by each API
' instance, in front of a stored procedure, with optional per-user row security. Get resolves the
' WebUID to a composite username, drops expired entries, then reuses the newest cached item with
' the same TaxReturnID, or loads, truncates and caches a fresh table. The cache is keyed only by
' TaxReturnID and holds unfiltered rows; CacheItem.ApplyLinq then filters per user into a new
' item, so successful calls never hand out the cached table itself.
Imports Microsoft.Data

Namespace DAL.Silos.TaxHousehold_SimpleList

	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxHousehold_SimpleList"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID; no match and duplicates
		''' both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](
			Optional TaxReturnID As Integer? = Nothing,
			Optional WebUID As Integer? = Nothing
		) As CacheItem

			' Load in-mem cache item if it exists
			Dim cacheItem As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxHousehold_SimpleList", .RootName = "TaxHousehold_SimpleList", .RootDisplayName = "TaxHousehold_SimpleList"}

			Dim compositeUsername As String = Nothing

			Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				' Intercept row security logic
				If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					' With row security on, a call without a user is finalised before any cache or
					' database access, so it never receives unfiltered rows.
					cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return cacheItem
				End If

				If WebUID.HasValue Then
					Dim dsResponse = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not dsResponse.Success Then
						cacheItem.Finalise(compositeUsername, Nothing, dsResponse.ExtendedErrorMessage, Nothing, Nothing, False)
						Return cacheItem
					Else
						' Reads the first row only; a successful security response is expected to
						' hold at least one row, or indexing row 0 throws out of Get.
						compositeUsername = dsResponse.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If
				End If

				' Remove expired entries
				For n = 1 To CacheItemList.Count
					' Count is fixed when the loop starts, and each entry is taken once and
					' re-added only if unexpired; with the default queue-backed collection each
					' live entry is seen once.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Perform fast mem-based search

				' Is cache hit ?
				For Each item In (From it In CacheItemList Order By it.ExpiryDateTime Descending)
					' Later expiries come first, so the most recently loaded match wins; both
					' branches match alike, and truncated hits are left to HandleDALIsMaxRows
					' below.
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

				If cacheItem.MasterData Is Nothing Then

					' Note: we have to hit db

					cacheItem.CacheItemID = Date.Now.Ticks
					cacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(EnumSilos.TaxHousehold_SimpleList)
					cacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(EnumSilos.TaxHousehold_SimpleList)
					cacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(EnumSilos.TaxHousehold_SimpleList)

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
						dT.BeginLoadData()
						da.Fill(dT)
						dT.EndLoadData()

						' Maxrows

						' peform maxrow checking

						Dim recordCount As Integer = dT.Rows.Count

						' MaxRows is nullable, and with Nothing this test is not True, so no rows
						' are cut. Example: 1200 rows and MaxRows 1000 keep the first 1000 and set
						' IsMaxRows.
						If recordCount > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							dT = dT.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
						End If

						cacheItem.MasterData = dT

						' Add to memory

						CacheItemList.Add(cacheItem)

						' Complete

						cacheItem.Finalise(compositeUsername, DALStartTime)

					Catch ex As SqlClient.SqlException
						' SQL and other errors go to different Finalise arguments and are not
						' rethrown, so the Success check below decides the outcome.
						cacheItem.Finalise(compositeUsername, DALStartTime, , , ex)
					Catch ex As Exception
						cacheItem.Finalise(compositeUsername, DALStartTime, , ex)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose() ' Note that dispose checks for oConn Nothing and Closed before Disposing
						da.Dispose()
					End Try

					If Not cacheItem.Success Then
						Return cacheItem
					End If

				End If

				If cacheItem.IsMaxRows Then ' NB: resides outside of cache load condition, as is not always executed
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				' Each successful path ends here and returns a row-filtered copy instead of the
				' cached instance.
				Return cacheItem.ApplyLinq(WebUID)

			Finally

				' Runs on every exit, including early returns made before the hourglass was shown.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke

			End Try

		End Function

	End Class

End Namespace
