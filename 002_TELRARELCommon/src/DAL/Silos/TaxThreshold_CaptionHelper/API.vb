' Fetches threshold caption data for an optional calendar year from a stored procedure, with an
' in-memory cache in front of it. Get first drops expired entries from the shared collection and
' then reuses the cached entry whose calendar year matches. On a miss it loads the timeout, expiry
' and row-limit settings, runs the procedure, trims the result to the row limit and adds the new
' entry to the cache. Callbacks on RENNONOR show and hide an hourglass and report results that
' were cut short.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxThreshold
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Exception

Namespace DAL.Silos.TaxThreshold_CaptionHelper

Public Class API

	Private Readonly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxThreshold_CaptionHelper"

	''' <summary>
	''' Returns a boolean if a specific row of data already exists for this ID in this table
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' Only a count of exactly one gives True, so a duplicate CacheItemID reports False.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal CalendarYear As Integer? = Nothing) As CacheItem

		Dim citm As New CacheItem(CalendarYear)
		citm.ProcName = "usp_GetTaxThreshold_CaptionHelper"
		citm.RootName = "TaxThreshold_CaptionHelper"
		citm.RootDisplayName = "TaxThreshold_CaptionHelper"
		Dim ErrMsg As String = Nothing
		
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' Takes each item once and adds back only unexpired ones; with 3 items and one
			' expired, 2 return to the collection.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Sorting by newest expiry first means the most recently loaded matching entry is the
			' one reused.
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
				If item.IsMaxRows Then
					If Not item.CalendarYear.ExactMatch(CalendarYear) Then Continue For
					citm = item
					Exit For
				Else
					If item.CalendarYear.ExactMatch(CalendarYear) Then 
						citm = item
						Exit For
					End If
				End If
			Next

			' MasterData is still Nothing only when no cached entry matched, so this branch
			' handles a cache miss.
			If citm.MasterData Is Nothing Then
				citm.CacheItemID = Date.Now.Ticks
				citm.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxThreshold_CaptionHelper)
				citm.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxThreshold_CaptionHelper)
				citm.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxThreshold_CaptionHelper)
			  
				Dim ssd As New Framework.Connection
				Dim sqc As SqlCommand
				Dim sda As New SqlDataAdapter
				Dim dt As New DataTable
				Dim StartTicks As Long = Date.Now.Ticks

				citm.Parameters = citm.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					If Not ssd.OpenConn(_appDbCredentials.Server, _
										_appDbCredentials.Database, _
										_appDbCredentials.UserName, _
										_appDbCredentials.Password) Then Throw New Exception(ssd.ConnectionError)

					' GET THE DATA
					sqc = New SqlCommand With {.Connection = ssd.Conn, _
											   .CommandType = CommandType.StoredProcedure, _
											   .CommandTimeout = citm.QueryTimeout, _
											   .CommandText = citm.ProcName}
					sqc.Parameters.AddRange(citm.SQLParameters.ToArray)
					sda.SelectCommand = sqc
					dt.BeginLoadData()
					sda.Fill(dt)
					dt.EndLoadData()

					'Limit the number of rows returned
					If dt.Rows.Count > citm.MaxRows Then
						citm.IsMaxRows = True
						dt = dt.AsEnumerable.Take(citm.MaxRows).CopyToDataTable
					End If

					citm.MasterData = dt

					CacheItemList.Add(citm)

					citm.Finalise(ErrMsg, StartTicks)

				Catch ex As SqlException
					citm.Finalise(ErrMsg, StartTicks, ,, ex)

				Catch ex As Exception
					citm.Finalise(ErrMsg, StartTicks, , ex)

				Finally
					If ssd IsNot Nothing Then ssd.CloseConn()
					ssd.Dispose()
					sda.Dispose()
				End Try
			    ' A failed load returns without raising the max-rows handler.
			    If citm.Success = False Then Return citm
		    End If

			If citm.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(citm)
			Return citm

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace
