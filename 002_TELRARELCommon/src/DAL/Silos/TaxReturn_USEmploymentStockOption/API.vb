Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_USEmploymentStockOption
	''' <summary>
	''' TaxReturn_USEmploymentStockOption
	''' </summary>
	Public Class API

		''' <summary>
		'''In memory data cache
		''' </summary>
		Private _CacheItemList As New BlockingCollection(Of CacheItem)
		''' <summary>
		''' The setter replaces the whole cache, and Get reads whichever instance is current on each
		''' call.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem)
			Get
				Return _CacheItemList
			End Get
			Set(value As BlockingCollection(Of CacheItem))
				_CacheItemList = value
			End Set
		End Property
		Friend Property CacheName As String = "TaxReturn_USEmploymentStockOption"

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		'''Indexer to return Boolean if a Cache item exists based on id
		''' </summary>
		''' <param name="id"></param>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Dim existingCacheItem = From item In CacheItemList
				Where item.CacheItemID = id
				' True only when exactly one cached item has this id, so no match and duplicate
				' ids both give False.
				Return existingCacheItem.Count = 1
			End Get
		End Property

		''' <summary>
		'''Get the data; from cache if available/valid else direct from database and refresh cache
		''' </summary>
		Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing	) As CacheItem

			Dim cacheItemResult = New CacheItem(TaxReturnID)
			cacheItemResult.ProcName = "usp_GetTaxReturn_USEmploymentStockOption"
			' Same text as CacheName; keep the two in step if either is renamed.
			cacheItemResult.RootName = "TaxReturn_USEmploymentStockOption"
			cacheItemResult.RootDisplayName = "TDO"
			Dim compositeUserName As String = Nothing

			' Stamped on every call, including the early returns below.
			Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try

				'RowSecurity
				If Common.Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					' With row security on, a call without a web user gets no data and reaches
					' neither the cache nor the database.
					cacheItemResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return cacheItemResult
				Else
					If WebUID IsNot Nothing Then
						Dim userGetResult = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
						If Not userGetResult.Success Then
							cacheItemResult.Finalise(compositeUserName, Nothing, userGetResult.ExtendedErrorMessage, Nothing, Nothing, False)
							Return cacheItemResult
						Else
							' A successful user lookup is taken to hold at least one row, and only
							' the first is read.
							compositeUserName = userGetResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
						End If
					End If
				End If


				'Remove expired cache items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				'Get cache item based on matching sql parameters else clone master data
				For Each item In From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending
					'Get the cache item with the most records i.e with a @param_max_rows as not = any particular number
					If item.IsMaxRows Then
						' Items are visited latest expiry first, so the first TaxReturnID match is
						' the most recently loaded copy; both branches take it.
						If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							cacheItemResult = item
							Exit For
						End If
					Else
						'Otherwise use most recently refreshed cache item with matching combination of parameters so users see most recent table changes
						If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							cacheItemResult = item
							Exit For
						End If
					End If
				Next

				'If no match is found then get from database and load master data
				If cacheItemResult.MasterData Is Nothing Then

					' Ticks serve as the id; see CacheExists for how a shared id is reported.
					cacheItemResult.CacheItemID = Date.Now.Ticks
					' All three settings are read with the same key, so change them together.
					cacheItemResult.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentStockOption)
					cacheItemResult.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentStockOption)
					cacheItemResult.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentStockOption)

					Dim FWConnection As Framework.Connection = New Framework.Connection()
					Dim sqlCmd As SqlClient.SqlCommand
					Dim SQLda As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter()
					Dim dt As DataTable = New DataTable()
					Dim loadStart As Long = Date.Now.Ticks
					' SQLParameters builds new objects on each read, so this list is separate from
					' the one added to the command.
					cacheItemResult.Parameters = cacheItemResult.SQLParameters

					Try
						Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						' A failed open becomes an exception so the generic Catch below finalises
						' it as an error.
						If Not FWConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(FWConnection.ConnectionError)
						sqlCmd = New SqlClient.SqlCommand With {.Connection = FWConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemResult.QueryTimeout, .CommandText = cacheItemResult.ProcName}
						sqlCmd.Parameters.AddRange(cacheItemResult.SQLParameters.ToArray())
						SQLda.SelectCommand = sqlCmd
						dt.BeginLoadData()
						SQLda.Fill(dt)
						dt.EndLoadData()
						' If MaxRows parameter was applied
						' Then if too many rows, show warning for first time in cache
						' Then Trim rowcount in memory after caching
						If dt.Rows.Count > cacheItemResult.MaxRows Then
							cacheItemResult.IsMaxRows = True
							' Keeps the first MaxRows rows in proc order. For example, 620 rows
							' with MaxRows 500 keeps 500 and sets IsMaxRows. With MaxRows 0, Take
							' yields nothing and CopyToDataTable throws, which the Catch reports
							' as a failed load.
							dt = dt.AsEnumerable.Take(cacheItemResult.MaxRows).CopyToDataTable
						End If
						cacheItemResult.MasterData = dt
						' Added only after the fill succeeded and MasterData is set, so a failed
						' load never enters the cache and every cached item can be served.
						CacheItemList.Add(cacheItemResult)

						cacheItemResult.Finalise(compositeUserName, loadStart, Nothing, Nothing, Nothing, False)

					Catch sqlEx As SqlClient.SqlException
						cacheItemResult.Finalise(compositeUserName, loadStart, Nothing, Nothing, sqlEx, False)
					Catch ex As Exception
						cacheItemResult.Finalise(compositeUserName, loadStart, Nothing, ex, Nothing, False)
					Finally
						If FWConnection IsNot Nothing Then FWConnection.CloseConn()
						FWConnection.Dispose()
						SQLda.Dispose()
					End Try

					' Only a fresh load can fail here; cache hits go straight to the row-limit
					' check.
					If Not cacheItemResult.Success Then
						Return cacheItemResult
					End If

				End If

				' Check for max rows
				' BEWARE: the previous logic checks the parameters used here are the same as the actual SP
				If cacheItemResult.IsMaxRows Then
					' Raised on every call that returns a trimmed item, cache hits included.
					Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)
				End If

				' ApplyLinq returns a new item with its own table, so callers never hold the
				' cached one.
				Return cacheItemResult.ApplyLinq(WebUID)

			Finally
				' Runs on every exit, including early returns and cache hits where the hourglass
				' was never shown.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
