' Fetches the non-US tax expense list for an optional tax return and keeps the results in a
' per-instance cache. API.Get first sweeps expired entries out of the shared BlockingCollection.
' It then reuses the cached CacheItem with the latest ExpiryDateTime whose TaxReturnID matches
' exactly. Otherwise it builds a new CacheItem, loads per-procedure settings from
' RENNONOR.DataLayer, fills a DataTable from the stored procedure, trims it to MaxRows and adds it
' to the cache. CacheItem turns its TaxReturnID into the SQL parameter list, and Finalise records
' the outcome that Get later reads through Success.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.ConversionHelper
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Helpers.QueryHelper
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Silos.TaxExpense_NonUSList
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxExpense_NonUSList

	Public Class API

		''' <summary>
		''' Supplied once by the constructor and used to open every new connection in Get.
		''' </summary>
		Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Holds each filled item until the expiry sweep in Get drops it; a cache hit returns the
		''' stored object itself.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxExpense_NonUSList"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this id, so two items created within
				' the same tick would both report False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
			Optional TaxReturnID As Int32? = Nothing
		) As CacheItem

			' Starts with no MasterData; a cache hit replaces it, and the MasterData check below
			' then skips the query.
			Dim ThisCacheItem As New CacheItem(TaxReturnID)

			ThisCacheItem.ProcName = "usp_GetTaxExpense_NonUSList"
			ThisCacheItem.RootName = "TaxExpense_NonUSList"
			ThisCacheItem.RootDisplayName = "TaxExpense_NonUSList"

			Dim user As String = Nothing

			' Update the last activity date/time (this is used to determine if the system is idle)
			RENNONOR.LastActivityDateTime = Date.Now

			' The Finally hides the hourglass on every exit path, including the early return on
			' failure.
			Try

				' Flush expired items (...this should be a separate function, but doesn't always get called!)
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' The loop bound is read once, so each item present at the start is taken and
					' re-added only if unexpired. For example, with 3 items of which 1 has
					' expired, 2 remain. If TryTake finds nothing, nothing is re-added.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Find most recent suitable item from cache
				' Note: Syncronised collections handle locks automatically
				For Each CacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' If return record set is a max row set, we can accept an exact match *only*
					If CacheItem.IsMaxRows Then
						If GeneralHelpers.ExactMatch(CacheItem.TaxReturnID, TaxReturnID) Then
							' The list is ordered by ExpiryDateTime descending, so the first match
							' found is the one expiring last. A truncated item is accepted only on
							' an exact TaxReturnID match and is otherwise skipped.
							ThisCacheItem = CacheItem
							Exit For
						Else
							Continue For
						End If
					End If

					' If the new comparable statement is entirely contained within the cached statement, we can use it
					If GeneralHelpers.ExactMatch(CacheItem.TaxReturnID, TaxReturnID) Then
						ThisCacheItem = CacheItem
						Exit For
					End If

				Next

				' MasterData is set only after a fill, so Nothing here means no cached item
				' matched.
				If ThisCacheItem.MasterData Is Nothing Then

					' The tick count becomes the id checked by CacheExists.
					ThisCacheItem.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row limit are looked up per stored procedure through the
					' enum value.
					ThisCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSList)
					ThisCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSList)
					ThisCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSList)

					Dim con As New Framework.Connection

					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					' Passed to Finalise on success and on both failure paths.
					Dim StartTime As Long = Date.Now.Ticks

					' Each read of SQLParameters creates new SqlParameter objects, so the ones
					' stored here are not the ones added to the command below.
					ThisCacheItem.Parameters = ThisCacheItem.SQLParameters

					Try

						' Show hour glass - may be overridden by the Presentaion layer
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is turned into an exception so the general Catch records
						' ConnectionError through Finalise.
						If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(con.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = con.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = ThisCacheItem.QueryTimeout,
							.CommandText = ThisCacheItem.ProcName
						}

						cmd.Parameters.AddRange(ThisCacheItem.SQLParameters.ToArray)

						da.SelectCommand = cmd

						' BeginLoadData suspends notifications, index maintenance and constraints
						' while Fill loads rows.
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' With MaxRows 500, a result of 501 rows sets IsMaxRows and keeps the
						' first 500. Exactly 500 rows is not flagged.
						If dt.Rows.Count > ThisCacheItem.MaxRows Then
							ThisCacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(ThisCacheItem.MaxRows).CopyToDataTable
						End If

						ThisCacheItem.MasterData = dt

						' Added before Finalise, so later calls can reuse this same object.
						CacheItemList.Add(ThisCacheItem)

						' Finalise
						ThisCacheItem.Finalise(user, StartTime, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						' SqlException and other exceptions go into different argument positions
						' of Finalise.
						ThisCacheItem.Finalise(user, StartTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						ThisCacheItem.Finalise(user, StartTime, Nothing, ex, Nothing, False)
					Finally
						con?.CloseConn()
						con.Dispose()
						da.Dispose()
					End Try

					' A failed fetch returns here, without calling the max-rows handler.
					If Not ThisCacheItem.Success Then
						Return ThisCacheItem
					End If

				End If

				' Hanle IsMaxRows
				If ThisCacheItem.IsMaxRows Then
					' This runs on cache hits too, so a truncated cached result triggers the
					' handler on every call.
					RENNONOR.HandleDALIsMaxRows?.Invoke(ThisCacheItem)
				End If

				Return ThisCacheItem

			Finally

				' Hide hour glass - may be overridden by the Presentaion layer
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	''' <summary>
	''' Adds the TaxReturnID cache key to the framework item and derives the stored procedure's
	''' input parameter from it.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property TaxReturnID As Int32?

		''' <summary>
		''' Builds a new list with a new parameter on every read, carrying the current TaxReturnID.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property

		''' <summary>
		''' Returns a separate list holding the same parameters that SQLParameters produces.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim p As New List(Of SqlParameter)
				p.AddRange(SQLParameters)
				Return p
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Int32?)
			Me.TaxReturnID = TaxReturnID
		End Sub

	End Class

End Namespace
