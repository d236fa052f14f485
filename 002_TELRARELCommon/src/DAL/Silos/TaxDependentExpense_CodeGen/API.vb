Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependentExpense_CodeGen

	''' <summary>
	''' Fills this cache on demand from usp_GetTaxDependentExpense_CodeGen. CacheItemList is per
	''' instance, so each API instance keeps its own entries.
	''' </summary>
	Public Class API

#Region " Class Variables "

		''' <summary>
		''' The application session level credentials holding information to connect to the Db.
		''' </summary>
		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials


		''' <summary>
		''' Cache holding collection.
		''' </summary>
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

		''' <summary>
		''' The name of this cache.
		''' </summary>
		Friend Property CacheName As String = "TaxDependentExpense_CodeGen"


		''' <summary>
		''' Indicates whether or not there is a valid cache with the item identifier.
		''' </summary>
		''' <param name="id">Unique identifier to check for any valid active cache.</param>
		''' <returns>True/False Boolean</returns>
		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' False when the ID is missing and also when it appears more than once.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region " Constructor "

		''' <summary>
		''' Default constructor to set application session credentials.
		''' </summary> 
		''' <param name="appDbCredentials">The application session level credentials holding information to connect to the Db within a cache call i.e. starting the proc execution.</param>
		Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

		''' <summary>
		''' Get a fully populated cache object filling it if necessary.
		''' </summary>
		''' <param name="TaxDependentProviderID">Passed on to the filtering of the returned cache object.</param>
		''' <param name="TaxReturnID">Unique Identifier of the tax return process the tax dependent expense relates to.</param>
		''' <returns>Cache object populated with SQL record set and status information.</returns>
		Public Function [Get](Optional ByVal TaxDependentProviderID As Integer? = Nothing, Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem


			' Set search criteria from parameters and assign to cache item used to check if cache is available:
			Dim newCacheItem As CacheItem = New CacheItem(TaxReturnID)
			' Cache entries are matched on TaxReturnID only. TaxDependentProviderID is applied
			' later by ApplyLinq, so one entry serves every provider.
			newCacheItem.ProcName = "usp_GetTaxDependentExpense_CodeGen"
			newCacheItem.RootName = "TaxDependentExpense_CodeGen"
			newCacheItem.RootDisplayName = "TaxDependentExpense_CodeGen"

			' An error message variable that will be appended if an error occurs
			Dim errMsg As String = Nothing

			' Update last activity time so that the Ping routine knows when the last call was made for the purposes of timeout (if applicatable).
			Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				' Expire any old cache records based on datetime expiry match:
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Check if a cached item exists for the search criteria.
				' The cache can contain more than one entry i.e. an non-expired entry
				' and a subsequent refreshed entry, therefore the most recent is used.
				For Each cache As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

					If cache.IsMaxRows Then
						' A cache item limited by max rows is only reused for exactly the same criteria, so that
						' a later call does not return fewer rows than the first call brought back.
						If Not GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
							Continue For
						End If
						newCacheItem = cache
						Exit For
					Else
						If GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
							newCacheItem = cache
							Exit For
						End If
					End If
				Next

				' Fill it if necessary:
				If newCacheItem.MasterData Is Nothing Then

					' Set additional cache parameters for filling the cache item if necessary
					newCacheItem.CacheItemID = DateTime.Now.Ticks
					' Timeout, expiry and max rows are all looked up with the same key, so all
					' three must change together.
					newCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependentExpense_CodeGen)
					newCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependentExpense_CodeGen)
					newCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependentExpense_CodeGen)

					Dim conn As New DAL.Framework.Connection()
					Dim cmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter
					Dim newDt As New DataTable
					Dim StartTicks As Long = DateTime.Now.Ticks

					' Construct sql parameters and assign to cacheitem
					newCacheItem.Parameters = newCacheItem.SQLParameters

					Try

						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						' Open connection and create new command including any parameters
						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
						' SQLParameters builds new SqlParameter objects on each call. This matters
						' because a parameter already attached to one command's collection cannot
						' be added to another.
						cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray())

						da.SelectCommand = cmd

						' Fill and add the recordset to the cache item:
						newDt.BeginLoadData()
						da.Fill(newDt)
						newDt.EndLoadData()

						' For example, with MaxRows 500 and 620 rows returned, only the first 500
						' rows are kept and IsMaxRows is set.
						If newDt.Rows.Count > newCacheItem.MaxRows Then
							newCacheItem.IsMaxRows = True
							newDt = (From row In newDt).Take(newCacheItem.MaxRows).CopyToDataTable()
						End If

						' Set data on the cache item:
						newCacheItem.MasterData = newDt

						' Add the item to the list of cache items and finalise after attempting to save a new cache item
						CacheItemList.Add(newCacheItem)

						' The item is added to the list only after a successful fill, so a failed
						' fill is never cached and the next call retries.
						newCacheItem.Finalise(errMsg, StartTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlClient.SqlException

						' SQL errors and other errors are passed to Finalise in separate
						' arguments.
						newCacheItem.Finalise(errMsg, StartTicks, Nothing, Nothing, ex, False)

					Catch ex As Exception

						newCacheItem.Finalise(errMsg, StartTicks, Nothing, ex, Nothing, False)

					Finally

						If conn IsNot Nothing Then
							' Runs on failure too, so the connection is released either way.
							conn.CloseConn()
						End If
						conn.Dispose()
						da.Dispose()

					End Try

					' If the item could not be filled then pass back the item with its error
					If Not newCacheItem.Success Then
						' A failed item is returned without filtering and is not shown as max-rows
						' limited.
						Return newCacheItem
					End If

				End If


				' Handle MAXROWS
				If newCacheItem.IsMaxRows = True Then
					' Indicate to the user that the recordset has been limited due to maxrows being reached.
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
				End If


				' Now apply any additional criteria to the cache data before returning:
				Return newCacheItem.ApplyLinq(TaxDependentProviderID)

			Finally

				' Runs on every exit, including cache hits where no hourglass was shown.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class


End Namespace
