' Serves the TaxEmployer_List result set from an in-memory cache, and runs usp_GetTaxEmployer_List
' only when no cached entry matches the requested TaxReturnID. [Get] first purges expired entries
' and then looks for a reusable one. On a miss it opens a connection with the stored credentials,
' fills a DataTable, trims it to MaxRows, adds it to CacheItemList and reports the outcome through
' Finalise. A cache hit returns the stored CacheItem instance itself, so callers share it with the
' cache. RENNONOR hooks record activity, show and hide the hour glass, and handle truncated
' results.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxEmployer_List
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' A concurrent collection used as a bag: [Get] takes items out and adds them back, so nothing
	''' blocks on it.
	''' </summary>
	Private _CacheItemList As New BlockingCollection(Of CacheItem)
	Private _CacheName As String = "TaxEmployer_List"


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
			' True only when exactly one item carries the id, so no match and duplicate ids both
			' give False; as the Default property it reads as api(id).
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property


#End Region

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional TaxReturnID As Integer? = Nothing _
		) As CacheItem

		' methodInstance is set to a new instance containing all the parameters 
		Dim methodInstance As New CacheItem(TaxReturnID)

		' set up items for root collection
		methodInstance.ProcName = "usp_GetTaxEmployer_List"
		methodInstance.RootName = "TaxEmployer_List"
		methodInstance.RootDisplayName = "TaxEmployer_List"
		Dim securityTable As String = Nothing

		'Mark the timer

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Expire all Cache Items that are due to expire
			For n = 1 To CacheItemList.Count
				' Count is read once, so each item present at the start is taken once and put back
				' only if its ExpiryDateTime is still ahead; of three items with one expired, two
				' remain.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next


			' Latest expiry comes first, so the newest matching entry wins; both branches reuse an
			' item only when ExactMatch holds for TaxReturnID, whether it was truncated or not.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(q) q.ExpiryDateTime)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						methodInstance = item
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						methodInstance = item
						Exit For
					End If
				End If
			Next item


			If methodInstance.MasterData Is Nothing Then
				' Clock ticks give the id that CacheExists looks up.
				methodInstance.CacheItemID = Date.Now.Ticks
				methodInstance.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployer_List)
				methodInstance.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployer_List)
				methodInstance.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployer_List)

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
						' With MaxRows 500 and 650 rows fetched, the first 500 are kept and
						' IsMaxRows is set; when MaxRows is Nothing the comparison is Nothing and
						' the table is not trimmed.
						methodInstance.IsMaxRows = True
						sampleTable = sampleTable.AsEnumerable.Take(methodInstance.MaxRows.Value).CopyToDataTable()
					End If

					methodInstance.MasterData = sampleTable


					' This line is reached only after Fill succeeds, so a failed query never
					' enters the cache.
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

				' A failed query returns here and skips the max-rows handler.
				If Not methodInstance.Success Then
					Return methodInstance
				End If

			End If


			If methodInstance.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(methodInstance)


			Return methodInstance

		Finally
			' Runs on every exit, including cache hits where the hour glass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace
