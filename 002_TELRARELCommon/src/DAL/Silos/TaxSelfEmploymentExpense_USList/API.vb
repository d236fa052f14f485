' Serves TaxSelfEmploymentExpense_USList rows from an in-memory cache and runs the stored
' procedure only on a cache miss. Both TaxReturnID and TaxSelfEmploymentID are sent to the
' procedure, so cache matching looks at both IDs. Each Get drops expired entries, then reuses a
' matching entry or loads, caps and caches a new one. It then returns ApplyLinq's new item, whose
' table is a copy of the cached rows filtered by TaxSelfEmploymentID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Properties

Namespace DAL.Silos.TaxSelfEmploymentExpense_USList

	Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmploymentExpense_USList"

    ''' <summary>
    ''' True only when exactly one cached entry carries this CacheItemID, which is taken from
    ''' Date.Now.Ticks at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
			Optional ByVal TaxReturnID As Int32? = Nothing,
			Optional ByVal TaxSelfEmploymentID As Int32? = Nothing
		) As CacheItem

			Dim cacheItemCurrent As New CacheItem(TaxReturnID, TaxSelfEmploymentID)

			cacheItemCurrent.ProcName = "usp_GetTaxSelfEmploymentExpense_USList"
			cacheItemCurrent.RootName = "TaxSelfEmploymentExpense_USList"
			cacheItemCurrent.RootDisplayName = "TaxSelfEmploymentExpense_USList"

			Dim errorMessageForLogging As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now()

			Try

				' Each entry is taken once, because the bound is read at loop start. Only entries
				' whose ExpiryDateTime is still ahead of now are added back.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Entries are searched latest expiry first, so the most recently loaded match is
				' adopted.
				For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
					' A capped entry holds only the first MaxRows rows, so it is reused only when
					' both IDs match exactly.
					If item.IsMaxRows Then
						If item.TaxReturnID.ExactMatch(TaxReturnID) AndAlso item.TaxSelfEmploymentID.ExactMatch(TaxSelfEmploymentID) Then
							cacheItemCurrent = item
							Exit For
						End If
					Else
						If item.TaxReturnID.ExactMatch(TaxReturnID) Then
							' Besides an exact match, an uncapped entry whose TaxSelfEmploymentID
							' is Nothing is reused for any requested TaxSelfEmploymentID, and
							' ApplyLinq does the narrowing. For example, a cached (12, Nothing)
							' entry serves a request for (12, 7).
							If item.TaxSelfEmploymentID Is Nothing OrElse item.TaxSelfEmploymentID.ExactMatch(TaxSelfEmploymentID) Then
								cacheItemCurrent = item
								Exit For
							End If
						End If
					End If
				Next

				' Cached entries always carry MasterData, so Nothing here means no entry was
				' adopted and the procedure must run.
				If cacheItemCurrent.MasterData Is Nothing Then

					cacheItemCurrent.CacheItemID = Date.Now.Ticks
					cacheItemCurrent.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USList)
					cacheItemCurrent.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USList)
					cacheItemCurrent.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USList)

					Dim _connection As New Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim adaptor As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim dt As New DataTable

					Dim dalStarted As Long = Date.Now.Ticks

					cacheItemCurrent.Parameters = cacheItemCurrent.SQLParameters

					Try

						RENNONOR.ShowDALHourGlass?.Invoke

						If _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(_connection.ConnectionError)
						End If

						cmd = New Microsoft.Data.SqlClient.SqlCommand With {
							.Connection = _connection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = cacheItemCurrent.QueryTimeout,
							.CommandText = cacheItemCurrent.ProcName
						}

						cmd.Parameters.AddRange(cacheItemCurrent.SQLParameters.ToArray)

						adaptor.SelectCommand = cmd

						dt.BeginLoadData()
						adaptor.Fill(dt)
						dt.EndLoadData()

						Dim actualRows As Integer = dt.Rows.Count

						' If MaxRows is Nothing, the comparison is Nothing and no cap applies.
						' With MaxRows 200 and 350 rows returned, IsMaxRows is set and the first
						' 200 rows are kept.
						If actualRows > cacheItemCurrent.MaxRows Then
							cacheItemCurrent.IsMaxRows = True
							dt = dt.AsEnumerable.Take(cacheItemCurrent.MaxRows.Value).CopyToDataTable
						End If

						cacheItemCurrent.MasterData = dt

						' The entry enters the shared cache before Finalise is called.
						CacheItemList.Add(cacheItemCurrent)

						cacheItemCurrent.Finalise(errorMessageForLogging, dalStarted, Nothing, Nothing, Nothing, False)

					Catch ex As Microsoft.Data.SqlClient.SqlException
						cacheItemCurrent.Finalise(errorMessageForLogging, dalStarted, Nothing, Nothing, ex, False)
					Catch ex As Exception
						cacheItemCurrent.Finalise(errorMessageForLogging, dalStarted, Nothing, ex, Nothing, False)
					Finally
						If _connection IsNot Nothing Then _connection.CloseConn()
						_connection.Dispose()
						adaptor.Dispose()
					End Try

					' When Success is False, the unfiltered item goes back without the max-rows
					' handler or filtering.
					If cacheItemCurrent.Success = False Then
						Return cacheItemCurrent
					End If

				End If


				' This fires for capped entries on both fresh loads and cache hits.
				If cacheItemCurrent.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemCurrent)
				End If

				Return cacheItemCurrent.ApplyLinq(TaxSelfEmploymentID)

			Finally
				' The hourglass is hidden on every exit, even when it was never shown.
				RENNONOR.HideDALHourGlass?.Invoke

			End Try
		End Function

	End Class

End Namespace
