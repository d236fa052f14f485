' Serves TaxEmployer_SimpleList rows from an in-memory cache filled by
' usp_GetTaxEmployer_SimpleList, with optional per-user row security. [Get] first applies the
' WebUID rules and then purges expired entries. It reuses a cached entry whose parameters cover
' the request; on a miss it runs the procedure, trims the result to MaxRows, caches the table and
' reports through Finalise. Each successful call ends in ApplyLinq, which returns a separate
' CacheItem filtered by TaxEmployerID, TaxReturnID and, when a WebUID is given, the user's client
' IDs. WebUID is neither part of the cache match nor a procedure parameter, so users share cached
' tables and differ only in that final filtering.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxEmployer_SimpleList
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _CacheItemList As New BlockingCollection(Of CacheItem)
	Private _CacheName As String = "TaxEmployer_SimpleList"


#Region "Parameters Properties"

#End Region

#Region "Cache Properties"

	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
		Get
			Return _CacheItemList
		End Get
		Set(value As BlockingCollection(Of CacheItem))
			_CacheItemList = value
		End Set
	End Property
	Friend Property CacheName As String
		Get
			Return _CacheName
		End Get
		Set(value As String)
			_CacheName = value
		End Set
	End Property


	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only for exactly one item with the id; duplicates give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property


#End Region

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional TaxEmployerID As Integer? = Nothing, _
		Optional TaxReturnID As Integer? = Nothing, _
		Optional WebUID As Integer? = Nothing _
		) As CacheItem

		' methodInstance is set to a new instance containing all the parameters 
		Dim methodInstance As New CacheItem(TaxEmployerID, TaxReturnID)

		' set up items for root collection
		methodInstance.ProcName = "usp_GetTaxEmployer_SimpleList"
		methodInstance.RootName = "TaxEmployer_SimpleList"
		methodInstance.RootDisplayName = "TaxEmployer_SimpleList"
		Dim securityTable As String = Nothing

		'Mark the timer

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			'get securityTable from the DBUser cache 
			If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
				' With row security on, a call without WebUID ends here before any cache or
				' database work; only this path passes True as Finalise's last argument.
				methodInstance.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return methodInstance
			Else
				If WebUID IsNot Nothing Then
					' A failed security lookup passes its ExtendedErrorMessage on and ends the
					' call.
					Dim securityCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not securityCache.Success Then
						methodInstance.Finalise(securityTable, Nothing, securityCache.ExtendedErrorMessage, Nothing, Nothing, False)
						Return methodInstance
					End If
					' The first security row's COMPOSITEUSERNAME becomes securityTable, which
					' every later Finalise call receives.
					securityTable = securityCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If
			End If


			'Expire all Cache Items that are due to expire
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				' Each item present at the start is taken once and re-added only if it has not yet
				' expired.
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next


			' Newest expiry comes first. A truncated entry is missing rows, so it is reused only
			' when both TaxEmployerID and TaxReturnID exactly match.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(q) q.ExpiryDateTime)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.TaxEmployerID, TaxEmployerID) _
					AndAlso GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						methodInstance = item
						Exit For
					End If
				Else
					' A complete entry also covers narrower requests: one cached with
					' TaxEmployerID Nothing serves a request for employer 12 when ExactMatch holds
					' for the TaxReturnID, and ApplyLinq then keeps only the rows with
					' TAXEMPLOYERID 12.
					If (item.TaxEmployerID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxEmployerID, TaxEmployerID)) _
					AndAlso (item.TaxReturnID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)) Then
						methodInstance = item
						Exit For
					End If
				End If
			Next item


			If methodInstance.MasterData Is Nothing Then
				' Clock ticks become the id that CacheExists checks.
				methodInstance.CacheItemID = Date.Now.Ticks
				methodInstance.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployer_SimpleList)
				methodInstance.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployer_SimpleList)
				methodInstance.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployer_SimpleList)

				'Setup Connections and Code to run the Query
				Dim conn As New Connection
				Dim sqlComm As SqlCommand
				Dim da As New SqlDataAdapter
				Dim sampleTable As New DataTable
				Dim sqlStart As Long = Date.Now.Ticks

				methodInstance.Parameters = methodInstance.SQLParameters

				Try

					'Show Hour Glass
					RENNONOR.ShowDALHourGlass?.Invoke()

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					sqlComm = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = methodInstance.QueryTimeout, .CommandText = methodInstance.ProcName}
					sqlComm.Parameters.AddRange(methodInstance.SQLParameters.ToArray)
					da.SelectCommand = sqlComm

					sampleTable.BeginLoadData()
					da.Fill(sampleTable)
					sampleTable.EndLoadData()

					'take only MaxRows
					If sampleTable.Rows.Count > methodInstance.MaxRows Then
						' Rows beyond MaxRows are dropped, so 650 rows fetched with MaxRows 500
						' leave 500; a Nothing MaxRows leaves the table whole.
						methodInstance.IsMaxRows = True
						sampleTable = sampleTable.AsEnumerable.Take(methodInstance.MaxRows.Value).CopyToDataTable()
					End If

					methodInstance.MasterData = sampleTable


					' Only a successful Fill reaches this line, and the unfiltered table is what
					' gets cached.
					CacheItemList.Add(methodInstance)

					methodInstance.Finalise(securityTable, sqlStart, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					methodInstance.Finalise(securityTable, sqlStart, Nothing, Nothing, ex, False)
				Catch ex As Exception
					methodInstance.Finalise(securityTable, sqlStart, Nothing, ex, Nothing, False)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				' A failed query returns the item as it is, without ApplyLinq.
				If Not methodInstance.Success Then
					Return methodInstance
				End If

			End If


			If methodInstance.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(methodInstance)


			'return a cloned instance of the cache item with only the rows that match 
			'the linq parameters and the filter criteria to the caller -  this will not change the cached data 

			Return methodInstance.ApplyLinq(TaxEmployerID, TaxReturnID, WebUID)

		Finally
			' Runs on every exit, including the early WebUID returns where no hour glass was
			' shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace
