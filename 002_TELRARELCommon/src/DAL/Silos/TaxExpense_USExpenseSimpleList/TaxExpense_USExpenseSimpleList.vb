' Fetches the US expense simple list for an optional tax return, caches the unfiltered result and
' gives each caller a row-security-filtered copy. API.Get rejects calls without a WebUID when
' RENNONOR.IsRowSecurity is set. When a WebUID is given, Get looks up the user name through
' DBUser_DALSecurity for logging. It then sweeps expired cache entries, reuses the latest-expiring
' item with an exactly matching TaxReturnID, or fills a new DataTable from the stored procedure,
' trims it to MaxRows and caches it. The result goes through CacheItem.ApplyLinq, which keeps only
' rows whose CLIENTID the WebUID may see according to RowSecurity. ApplyLinq always returns a new
' item, so the cached table is left unchanged.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.ConversionHelper
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Helpers.QueryHelper
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Silos.TaxExpense_USExpenseSimpleList
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxExpense_USExpenseSimpleList

	Public Class API

		Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Cached tables are unfiltered and matched on TaxReturnID only, so one fill serves every
		''' WebUID and filtering happens per call in ApplyLinq.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxExpense_USExpenseSimpleList"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item carries this tick-based id.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' WebUID is not sent to the stored procedure; it only drives the security check, the
		''' logged user name and row filtering.
		''' </summary>
		Public Function [Get](
			Optional TaxReturnID As Int32? = Nothing,
			Optional WebUID As Int32? = Nothing
		) As CacheItem

			Dim ThisCacheItem As New CacheItem(TaxReturnID)

			ThisCacheItem.ProcName = "usp_GetTaxExpense_USExpenseSimpleList"
			ThisCacheItem.RootName = "TaxExpense_USExpenseSimpleList"
			ThisCacheItem.RootDisplayName = "TaxExpense_USExpenseSimpleList"

			Dim user As String = Nothing

			' Update the last activity date/time (this is used to determine if the system is idle)
			RENNONOR.LastActivityDateTime = Date.Now

			Try

				' Handle row security errors
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					' Returns before any cache sweep or query, with no data. This is the only
					' Finalise call in Get whose last argument is True.
					ThisCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return ThisCacheItem
				End If

				' Add user name for logging
				If WebUID.HasValue Then
					' A failed user lookup passes its ExtendedErrorMessage to Finalise and stops
					' the fetch.
					Dim auth As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not auth.Success Then
						ThisCacheItem.Finalise(user, Nothing, auth.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ThisCacheItem
					End If
					' Reads only the first row of the successful lookup.
					user = auth.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Flush expired items (...this should be a separate function, but doesn't always get called!)
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' The bound is read once, so each starting item is taken and re-added only
					' while unexpired.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Find most recent suitable item from cache
				' Note: Syncronised collections handle locks automatically
				For Each CacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' If return record set is a max row set, we can accept an exact match *only*
					If CacheItem.IsMaxRows Then
						' Truncated items are used only on an exact TaxReturnID match and are
						' otherwise skipped.
						If GeneralHelpers.ExactMatch(CacheItem.TaxReturnID, TaxReturnID) Then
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

				' Nothing here means no cached item matched, so the stored procedure is run.
				If ThisCacheItem.MasterData Is Nothing Then

					' The tick count becomes the id tested by CacheExists.
					ThisCacheItem.CacheItemID = Date.Now.Ticks
					ThisCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_USExpenseSimpleList)
					ThisCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_USExpenseSimpleList)
					ThisCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_USExpenseSimpleList)

					Dim con As New Framework.Connection

					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim StartTime As Long = Date.Now.Ticks

					' SQLParameters builds new parameter objects on each read, so the command
					' receives different instances from these.
					ThisCacheItem.Parameters = ThisCacheItem.SQLParameters

					Try

						' Show hour glass - may be overridden by the Presentaion layer
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is thrown so the general Catch records ConnectionError.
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

						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' With MaxRows 200 and 250 rows returned, IsMaxRows is set and rows 1 to
						' 200 are kept.
						If dt.Rows.Count > ThisCacheItem.MaxRows Then
							ThisCacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(ThisCacheItem.MaxRows).CopyToDataTable
						End If

						ThisCacheItem.MasterData = dt

						' The cache stores the full, unfiltered table.
						CacheItemList.Add(ThisCacheItem)

						' Finalise
						ThisCacheItem.Finalise(user, StartTime, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						ThisCacheItem.Finalise(user, StartTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						ThisCacheItem.Finalise(user, StartTime, Nothing, ex, Nothing, False)
					Finally
						con?.CloseConn()
						con.Dispose()
						da.Dispose()
					End Try

					' Failures are returned directly, without going through ApplyLinq.
					If Not ThisCacheItem.Success Then
						Return ThisCacheItem
					End If

				End If

				' Hanle IsMaxRows
				If ThisCacheItem.IsMaxRows Then
					' The handler receives the unfiltered cached item. After this, ApplyLinq
					' produces the per-user copy that is returned.
					RENNONOR.HandleDALIsMaxRows?.Invoke(ThisCacheItem)
				End If

				' Return defined fields (Linq)
				Return ThisCacheItem.ApplyLinq(WebUID)

			Finally

				' Hide hour glass - may be overridden by the Presentaion layer
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	''' <summary>
	''' Adds the TaxReturnID cache key, derives the stored procedure parameter from it, and produces
	''' filtered copies for callers.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property TaxReturnID As Int32?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property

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

		''' <summary>
		''' Copies the identity and expiry metadata onto a new item and gives it its own MasterData
		''' table, so callers never hold the cached table.
		''' </summary>
		Public Function ApplyLinq(
			WebUID As Int32?
		) As CacheItem

			Dim ThisCacheItem As New CacheItem(TaxReturnID)

			' Populate standard properties
			ThisCacheItem.CacheItemID = Me.CacheItemID
			ThisCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			ThisCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			ThisCacheItem.ProcName = Me.ProcName
			ThisCacheItem.RootName = Me.RootName
			ThisCacheItem.RootDisplayName = Me.RootDisplayName
			ThisCacheItem.IsMaxRows = Me.IsMaxRows

			' Apply Linq
			Dim ApplicableClientIDs As New List(Of Int32?)
			' Allowed client ids are the distinct CLIENTID values in this WebUID's RowSecurity
			' data.
			If WebUID.HasValue Then ApplicableClientIDs = GeneralHelpers.DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
			If WebUID.HasValue Then
				Dim Master As IEnumerable(Of DataRow)
				Try
					' Where is deferred, so the predicate actually runs when Master.Count and
					' CopyToDataTable enumerate below.
					Master =
						Me.MasterData _
						.AsEnumerable _
						.Where(Function(row)
								 If WebUID.HasValue Then
									 ' Rows without a CLIENTID are kept. For example, if the
									 ' allowed ids are 5 and 7, rows with CLIENTID 5 or Nothing
									 ' are kept and a row with 9 is dropped.
									 If row.Field(Of Int32?)(Fields.CLIENTID).HasValue Then
										 Return ApplicableClientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID))
									 End If
								 End If
								 Return True
							 End Function _
						) _
						.Select(Function(row) row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxExpense_USExpenseSimpleList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when no row passes the filter,
				' Clone supplies an empty table with the same columns.
				If Not Master Is Nothing AndAlso Master.Count > 0 Then
					ThisCacheItem.MasterData = Master.CopyToDataTable
				Else
					ThisCacheItem.MasterData = Me.MasterData.Clone
				End If
			Else
				' Without a WebUID, no filter is applied; Copy duplicates schema and rows so
				' changes by the caller do not reach the cache.
				ThisCacheItem.MasterData = Me.MasterData.Copy
			End If

			Return ThisCacheItem

		End Function

	End Class

End Namespace
