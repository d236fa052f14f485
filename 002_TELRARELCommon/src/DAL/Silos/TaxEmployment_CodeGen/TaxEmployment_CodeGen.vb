' Serves the results of the usp_GetTaxEmployment_CodeGen stored procedure through an in-memory
' cache keyed by TaxReturnID. Each Get first drops expired entries and then reuses the matching
' entry with the latest expiry. Only when nothing matches does it open a connection with the
' constructor's credentials, run the procedure, trim the result to the configured row limit and
' store it. A successful result is returned through the entry's ApplyLinq with the TaxEmployerID
' argument, while a failed query returns the entry itself with Success False. The wait-indicator
' hook on RENNONOR is hidden on every exit from Get.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployment_CodeGen

' -------------------------
' Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen
' -------------------------
Public Class API
	''' <summary>
	''' Set once by the constructor and used for every cache miss.
	''' </summary>
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

	''' <summary>
	''' Entries shared by all Get calls on this instance; items can be taken and re-added during
	''' expiry without explicit locking.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxEmployment_CodeGen"

	''' <summary>
	''' True only when exactly one entry has this ID; no match and duplicate IDs both give False.
	''' IDs are Date.Now.Ticks taken at fetch time.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Dim matches = From item In CacheItemList Where item.CacheItemID = id
			Return If(matches.Count = 1, True, False)
		End Get
	End Property

	Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional TaxEmployerID As Integer? = Nothing) As CacheItem

	' Get Cache - remove any expired (for all parms in Proc)
	' Find requested ObjectProcData from the collection that has the exact parms requested
	' hoping to find CacheData Item with an records with IDs that match this one item we seek
	' eg looking for single EmployerID - dont just find list with several employerIds

		Dim oCacheDataItem As New CacheItem(TaxReturnID) With {
				.ProcName = "usp_GetTaxEmployment_CodeGen",
				.RootName = "TaxEmployment_CodeGen",
				.RootDisplayName = "TaxEmployment_CodeGen"
			}

		Dim queryElapsed As String = Nothing

		' expire cache
		RENNONOR.LastActivityDateTime = Date.Now()
		Try
			' Takes each of the entries counted at loop start and re-adds only those not yet
			' expired, dropping the rest in place. Example: three entries, one of which expired a
			' minute ago, leave two.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Latest expiry first, so when several entries match, the one that lives longest is
			' reused; both branches reuse an entry only when GeneralHelpers.ExactMatch holds for
			' TaxReturnID.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ByVal ci As CacheItem) ci.ExpiryDateTime)
				If item.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						Continue For
					End If

					oCacheDataItem = item
					Exit For
				Else
					If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						oCacheDataItem = item
						Exit For
					End If
				End If
			Next

			' MasterData is still Nothing only when no cached entry matched, so this is the
			' cache-miss path.
			If oCacheDataItem.MasterData Is Nothing Then
				' Populate Cache - Create New instance
				oCacheDataItem.CacheItemID = Date.Now.Ticks
				' Timeout, expiry and row limit are looked up in the data layer's settings for
				' this procedure.
				oCacheDataItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployment_CodeGen)
				oCacheDataItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployment_CodeGen)
				oCacheDataItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployment_CodeGen)
				Dim oCnn As New DAL.Framework.Connection
				Dim oCmd As Microsoft.Data.SqlClient.SqlCommand
				Dim oDad As New Microsoft.Data.SqlClient.SqlDataAdapter
				Dim oDt As New DataTable
				Dim queryStart As Long = Date.Now.Ticks
				oCacheDataItem.Parameters = oCacheDataItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception so it is recorded through Finalise like
					' any other failure.
					If oCnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
													_appDbCredentials.Password) = False Then
						Throw New Exception(oCnn.ConnectionError)
					End If

					oCmd = New Microsoft.Data.SqlClient.SqlCommand With {
						.Connection = oCnn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = oCacheDataItem.QueryTimeout,
						.CommandText = oCacheDataItem.ProcName
					}

					oCmd.Parameters.AddRange(oCacheDataItem.SQLParameters.ToArray())
					oDad.SelectCommand = oCmd

					oDt.BeginLoadData()
					oDad.Fill(oDt)
					oDt.EndLoadData()

					' Stick everything in its place - table
					Dim count As Integer = oDt.Rows.Count
					' Rows beyond MaxRows are cut and the entry is flagged; e.g. MaxRows 500 with
					' 620 rows keeps the first 500 and sets IsMaxRows True. If MaxRows is Nothing
					' the comparison yields Nothing, which If treats as False, so nothing is cut.
					If count > oCacheDataItem.MaxRows Then
						oCacheDataItem.IsMaxRows = True
						oDt = oDt.AsEnumerable.Take(oCacheDataItem.MaxRows.Value).CopyToDataTable
					End If
					oCacheDataItem.MasterData = oDt

					' Cached as soon as it holds data, before Finalise records the timing.
					CacheItemList.Add(oCacheDataItem)

					oCacheDataItem.Finalise(queryElapsed, queryStart, Nothing, Nothing, Nothing, False)
				Catch ex As Microsoft.Data.SqlClient.SqlException
					' SQL errors and other errors go to different Finalise arguments, so the entry
					' keeps which kind of failure occurred.
					oCacheDataItem.Finalise(queryElapsed, queryStart, Nothing, Nothing, ex, False)
				Catch ex As Exception
					oCacheDataItem.Finalise(queryElapsed, queryStart, Nothing, ex, Nothing, False)
				Finally
					oCnn?.CloseConn()
					oCnn.Dispose()
					oDad.Dispose()
				End Try
				' A failed entry skips the max-rows hook and ApplyLinq and is returned as it is.
				If Not oCacheDataItem.Success Then
					Return oCacheDataItem
				End If
			End If

			' Raised for cached and newly fetched entries alike, each time a truncated result is
			' served.
			If oCacheDataItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheDataItem)
			End If

			' The caller receives what the entry's ApplyLinq returns for TaxEmployerID.
			Return oCacheDataItem.ApplyLinq(TaxEmployerID)
		Finally
			' Runs on every exit, including cache hits, which never call ShowDALHourGlass.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class

Public Class CacheExpiry
End Class

End Namespace
