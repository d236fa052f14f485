' Returns the result rows of the usp_GetTaxGift_ToPersonList procedure for one tax return, keeping
' each fetched result in an in-memory list owned by the API instance. Get first drops expired
' entries, then looks for a live entry whose TaxReturnID passes ExactMatch against the request.
' Only on a miss does it read the procedure's timeout, expiry and row cap, run the procedure and
' store the trimmed table. The hourglass show and hide callbacks bracket the work, and any capped
' result, cached or fresh, is passed to the max-rows handler before return.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxGift_ToPersonList

	Public Class API

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxGift_ToPersonList"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry has this ID; no match and duplicate matches
				' both give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			MyBase.New()
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' On a cache hit the stored entry itself is returned, so callers share that object with
		''' the cache.
		''' </summary>
		Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
			Dim item As New CacheItem(TaxReturnID)
			item.ProcName = "usp_GetTaxGift_ToPersonList"
			item.RootName = "TaxGift_ToPersonList"
			item.RootDisplayName = "TaxGift_ToPersonList"

			Dim userName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' First we eliminate expired items.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' TryTake removes each entry and only unexpired ones are put back; the loop
					' bound is read once, so every entry present at the start is visited once.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Then loop all remaining (unexpired) items (newest first) to try to find a match.
				For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
					' Both branches accept the first entry, in newest-expiry order, whose
					' TaxReturnID passes ExactMatch.
					If cachedItem.IsMaxRows Then

						If Not cachedItem.TaxReturnID.ExactMatch(TaxReturnID) Then _
						       Continue For

						' We have found a match on criteria.
						item = cachedItem
						Exit For

					Else
						If cachedItem.TaxReturnID.ExactMatch(TaxReturnID) Then
							item = cachedItem
							Exit For

						End If
					End If
				Next

				' No data means no cached entry matched, so the new item is filled from the
				' database.
				If item.MasterData Is Nothing Then
					item.CacheItemID = Date.Now.Ticks

					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonList)

					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonList)

					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonList)

					Dim conn As New Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim tbl As New DataTable
					Dim startDateTicks As Long = Date.Now.Ticks

					item.Parameters = item.SQLParameters

					Try
						' show hourglass
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is raised as an exception so the general handler below
						' finalises it.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

						cmd = New Microsoft.Data.SqlClient.SqlCommand With _
						{
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = item.QueryTimeout,
							.CommandText = item.ProcName
						}

						cmd.Parameters.AddRange(item.SQLParameters.ToArray)
						adp.SelectCommand = cmd

						tbl.BeginLoadData()
						adp.Fill(tbl)
						tbl.EndLoadData()

						' Handle MaxRows
						If tbl.Rows.Count > item.MaxRows Then
							' If MaxRows is Nothing the comparison gives Nothing and no trimming
							' occurs; with MaxRows 500 and 732 rows fetched, the flag is set and
							' the first 500 rows are kept.
							item.IsMaxRows = True
							tbl = tbl.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
						End If

						item.MasterData = tbl
						' Only a successful fill reaches the cache; failures are finalised but not
						' stored.
						CacheItemList.Add(item)
						item.Finalise(userName, startDateTicks)

					Catch ex As Microsoft.Data.SqlClient.SqlException
						' SQL errors go into a different Finalise argument than other exceptions.
						item.Finalise(userName, startDateTicks, , , ex)
					Catch ex As Exception
						item.Finalise(userName, startDateTicks, , ex)
					Finally
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						adp.Dispose()
					End Try

					If Not item.Success Then
						Return item
					End If
				End If

				If item.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				End If

				Return item


			Finally
				' hide hourglass
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try


		End Function

	End Class

	Public Class CacheExpiry
	End Class
End Namespace
