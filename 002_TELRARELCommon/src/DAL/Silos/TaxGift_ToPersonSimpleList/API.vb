' Returns the simple gift list for one tax return, with row-level security layered over the same
' cache-then-query flow as the full list. When row security is on, a WebUID is required; when one
' is given, the user's name is looked up and passed to Finalise. The cache is keyed only by
' TaxReturnID, so one unfiltered table serves every user. Each return goes through ApplyLinq to
' cut that table down to the rows the user may see.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_ToPersonSimpleList

	Public Class API

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxGift_ToPersonSimpleList"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			MyBase.New()
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
			Dim item As New CacheItem(TaxReturnID)
			item.ProcName = "usp_GetTaxGift_ToPersonSimpleList"
			item.RootName = "TaxGift_ToPersonSimpleList"
			item.RootDisplayName = "TaxGift_ToPersonSimpleList"

			Dim userName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' Without a WebUID under row security, the item is finalised with the sixth
				' argument True and returned empty, before any cache or database work.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					item.Finalise(Nothing, , , , , True)
					Return item
				End If

				If WebUID IsNot Nothing Then
					' get the user's name which will be stored in the cache item.
					Dim dsComp As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					' A failed user lookup is returned carrying that lookup's error message.
					If Not dsComp.Success Then
						item.Finalise(userName, , dsComp.ExtendedErrorMessage)
						Return item
					End If
					' The name comes from the first row of the lookup; with no WebUID it stays
					' Nothing.
					userName = (dsComp.Data.Rows(0)).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' First we eliminate expired items.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' Expired entries are dropped: each is taken once and only unexpired ones go
					' back.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Then loop all remaining (unexpired) items (newest first) to try to find a match.
				For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
					' Matching ignores WebUID, so a table cached for one user is reused for
					' another.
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

				If item.MasterData Is Nothing Then
					' The tick count becomes the ID that CacheExists looks up.
					item.CacheItemID = Date.Now.Ticks

					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonSimpleList)

					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonSimpleList)

					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_ToPersonSimpleList)

					Dim conn As New Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim tbl As New DataTable
					Dim startDateTicks As Long = Date.Now.Ticks

					item.Parameters = item.SQLParameters

					Try
						' show hourglass
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open becomes an exception, so the general handler finalises it.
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
							' A MaxRows of Nothing makes the test false; MaxRows 200 with 350 rows
							' fetched keeps the first 200 and sets the flag.
							item.IsMaxRows = True
							tbl = tbl.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
						End If

						item.MasterData = tbl
						' The unfiltered table is what gets cached, and only successful fills are
						' stored.
						CacheItemList.Add(item)
						item.Finalise(userName, startDateTicks)

					Catch ex As Microsoft.Data.SqlClient.SqlException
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

				' ApplyLinq returns a new item, so callers never hold the cached entry or its
				' table.
				Return item.ApplyLinq(WebUID)


			Finally
				' hide hourglass
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try


		End Function

	End Class

	Public Class CacheExpiry
	End Class
End Namespace
