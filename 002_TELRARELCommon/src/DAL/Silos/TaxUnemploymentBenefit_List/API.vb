' Loads the unemployment-benefit list for a tax return through a stored procedure and keeps the
' results in a thread-safe in-memory list of cache items. Get first removes expired entries, then
' reuses the newest entry whose TaxReturnID matches. Only on a miss does it open a connection,
' fill a DataTable, cut it to the configured row limit and add the new entry. Hooks on RENNONOR
' show and hide an hourglass and report when rows were cut.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.TaxUnemploymentBenefit_List
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxUnemploymentBenefit_List"

	''' <summary>
	''' True only when exactly one entry has this ID, so both zero entries and duplicates give
	''' False.
	''' </summary>
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem
		Dim cItem As New CacheItem(TaxReturnID) With {
			.ProcName = "usp_GetTaxUnemploymentBenefit_List",
			.RootName = "TaxUnemploymentBenefit_List",
			.RootDisplayName = "TaxUnemploymentBenefit_List"
		}

		Dim errMessage As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Takes each entry once and adds it back only if it has not expired, and the count is
			' fixed at the start. For example, with three entries of which one has expired, two
			' remain.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

			' Goes from the latest expiry first, so the most recently loaded match wins. Both
			' branches match on TaxReturnID the same way.
			For Each item In (From cacheItems In CacheItemList Order By cacheItems.ExpiryDateTime Descending)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						cItem = item
						Exit For
					End If
					Continue For
				End If
				If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
					cItem = item
					Exit For
				End If
			Next

			' MasterData is still Nothing only when no cached entry matched.
			If cItem.MasterData Is Nothing Then
				' The ticks become the entry's ID, the value that CacheExists looks up.
				cItem.CacheItemID = DateTime.Now.Ticks
				cItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_List)
				cItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_List)
				cItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_List)

				Dim conn = New Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable

				Dim executionTicks = DateTime.Now.Ticks
				cItem.Parameters = cItem.SQLParameters

				Try
					' The Finally block at the end hides the hourglass on every path, including
					' cache hits where it was never shown.
					RENNONOR.ShowDALHourGlass?.Invoke()
					If conn.OpenConn(_appDbCredentials.Server,
				 _appDbCredentials.Database,
				 _appDbCredentials.UserName,
				 _appDbCredentials.Password) = False Then

						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cItem.QueryTimeout,
						.CommandText = cItem.ProcName
					}
					cmd.Parameters.AddRange(cItem.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					' For example, with MaxRows at 500 and 620 rows returned, IsMaxRows is set and
					' the first 500 rows are kept. If MaxRows is Nothing, the comparison is
					' Nothing and counts as false.
					If dt.Rows.Count > cItem.MaxRows Then
						cItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cItem.MaxRows.Value).CopyToDataTable
					End If

					cItem.MasterData = dt
					' Only a fill that completes is added, because an exception jumps past this
					' line.
					CacheItemList.Add(cItem)
					cItem.Finalise(errMessage, executionTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As SqlException
					cItem.Finalise(errMessage, executionTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					cItem.Finalise(errMessage, executionTicks, Nothing, ex, Nothing, False)
				Finally
					conn?.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try
				' A failed load is returned with its error state and without calling the max-rows
				' handler.
				If cItem.Success = False Then
					Return cItem
				End If
			End If

			' Also runs on each cache hit of a cut entry, not only on the first load.
			If cItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(cItem)
			End If
			Return cItem
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace
