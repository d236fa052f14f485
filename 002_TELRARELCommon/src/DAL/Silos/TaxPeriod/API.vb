' Serves tax-period rows from the usp_GetTaxPeriod stored procedure through an in-memory cache of
' CacheItem objects held in CacheItemList. Get first drops expired entries and then looks for a
' cached entry whose TaxPeriodID matches the request. Only on a miss does it open a connection,
' fill a DataTable, cap the rows at MaxRows and add the new entry to the list. CacheExists checks
' by CacheItemID whether an entry is present. RENNONOR supplies timeouts, expiry and row limits,
' and receives hourglass and max-rows callbacks.
#Region "Imports statements"

Imports System.Collections.Concurrent
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Data

#End Region

Namespace DAL.Silos.TaxPeriod

Public Class API

#Region "Private Properties"

	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Internal Properties"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPeriod"

#End Region

#Region "Public Default Property"

    Public Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; no match or duplicates give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Constructor"

	Public Sub New(appDbCredentials As AppDBCredentials)

		Me._appDbCredentials = appDbCredentials

	End Sub

#End Region

#Region "Get"

	Public Function [Get](Optional TaxPeriodID As Integer? = Nothing) As CacheItem

		Dim CacheItemReturn As New CacheItem(TaxPeriodID) With {.ProcName = "usp_GetTaxPeriod", .RootName = "TaxPeriod", .RootDisplayName = "TaxPeriod"}
		Dim cachedItem As CacheItem
		Dim errorMethod As String = Nothing
		Dim dataAdapterCommand As SqlCommand
		Dim timer1 As Long

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			' Count is read once, so each entry present now is taken once and put back only if its
			' ExpiryDateTime is still in the future; expired entries are dropped.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Entries with the latest expiry are checked first, so the freshest match wins.
			For Each cachedItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)

				If cachedItem.IsMaxRows Then

					If GeneralHelpers.ExactMatch(cachedItem.TaxPeriodID, TaxPeriodID) Then
						CacheItemReturn = cachedItem
						Exit For
					End If

				Else

					If GeneralHelpers.ExactMatch(cachedItem.TaxPeriodID, TaxPeriodID) Then
						CacheItemReturn = cachedItem
						Exit For
					End If

				End If

			Next

			' A missing MasterData means there was no cache hit, so the procedure is run and a new
			' entry is built.
			If CacheItemReturn.MasterData Is Nothing Then

				CacheItemReturn.CacheItemID = Date.Now.Ticks
				CacheItemReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPeriod)
				CacheItemReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPeriod)
				CacheItemReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPeriod)

				Dim dbConnection As New Connection
				Dim dataAdapter As New SqlDataAdapter
				Dim resultTable As New DataTable
				timer1 = Date.Now.Ticks
				CacheItemReturn.Parameters = CacheItemReturn.SQLParameters
				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dbConnection.ConnectionError)
					End If

					dataAdapterCommand = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItemReturn.QueryTimeout, .CommandText = CacheItemReturn.ProcName}
					' SQLParameters builds fresh SqlParameter objects on each read, so the ones
					' stored in Parameters are not also bound to this command's collection.
					dataAdapterCommand.Parameters.AddRange(CacheItemReturn.SQLParameters.ToArray)
					dataAdapter.SelectCommand = dataAdapterCommand

					resultTable.BeginLoadData()
					dataAdapter.Fill(resultTable)
					resultTable.EndLoadData()

					' Does MaxRows apply to this provider?
					If resultTable.Rows.Count > CacheItemReturn.MaxRows Then
						' For example, 250 rows with MaxRows 200 flags the entry and keeps only
						' the first 200 rows.
						CacheItemReturn.IsMaxRows = True
						resultTable = resultTable.AsEnumerable.Take(CacheItemReturn.MaxRows.Value).CopyToDataTable
					End If

					CacheItemReturn.MasterData = resultTable

					' Only a successfully filled entry is added to the cache; a failure is
					' recorded by Finalise instead.
					CacheItemList.Add(CacheItemReturn)

					CacheItemReturn.Finalise(errorMethod, timer1, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					CacheItemReturn.Finalise(errorMethod, timer1, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					CacheItemReturn.Finalise(errorMethod, timer1, Nothing, ex, Nothing, False)
				Finally
					If dbConnection IsNot Nothing Then dbConnection.CloseConn()
					dbConnection.Dispose()
					dataAdapter.Dispose()
				End Try

				If Not CacheItemReturn.Success Then Return CacheItemReturn

			End If

			If CacheItemReturn.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItemReturn)
			End If

			Return CacheItemReturn

		Finally
			' Runs on every path, including cache hits and early returns.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class

End Namespace
