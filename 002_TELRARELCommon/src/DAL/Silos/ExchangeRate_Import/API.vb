' Runs a stored procedure with no arguments, stores its rows in a DataTable and keeps that table
' in a time-limited, per-instance cache. Get first drops expired entries and then returns the
' cached entry with the latest expiry. If the cache is empty, Get opens a connection with the
' stored credentials, fills a new CacheItem, trims it to the configured row limit, caches it and
' finalises it. Hooks on the shared Helpers.RENNONOR object show and hide an hourglass and report
' trimmed results.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.DataTableExtensions


Namespace DAL.Silos.ExchangeRate_Import

	Public Class API

#Region " Cache Settings "
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = _
   New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "ExchangeRate_Import"

		''' <summary>
		''' Being Default, this allows api(id). It is true only when exactly one cached item has
		''' that CacheItemID, so no match or duplicate matches both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(i) i.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

		Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Function [Get]() As CacheItem

			Dim item As New CacheItem
			item.ProcName = "usp_GetExchangeRate_Import"
			item.RootName = "ExchangeRate_Import"
			item.RootDisplayName = "ExchangeRate_Import"

			Dim ErrorMessage As String = Nothing
			Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				'Clear expired cache items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' The For bound is read once. The default queue behind BlockingCollection
					' hands out items front first and adds them at the back, so each item present
					' at the start is checked once. Expired items are not re-added, which drops
					' them.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Descending expiry order puts the newest entry first. With an empty cache the
				' body never runs, and item stays the one built above, whose MasterData is
				' Nothing.
				For Each c As CacheItem In CacheItemList.OrderByDescending(Function(misc) misc.ExpiryDateTime)
					item = c
					Exit For
				Next

				If item.MasterData Is Nothing Then
					item.CacheItemID = Date.Now.Ticks
					item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRate_Import)
					item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRate_Import)
					item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRate_Import)

					Dim Db As New Connection
					Dim Command As SqlCommand
					Dim DA As New SqlDataAdapter
					Dim DT As New DataTable

					Dim ProcessStartDateTime As Long = Date.Now.Ticks

					item.Parameters = item.SQLParameters

					Try
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						If Not Db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Db.ConnectionError)

						Command = New SqlCommand
						Command.Connection = Db.Conn
						Command.CommandType = Data.CommandType.StoredProcedure
						Command.CommandTimeout = item.QueryTimeout
						Command.CommandText = item.ProcName

						Command.Parameters.AddRange(item.SQLParameters.ToArray)

						DA.SelectCommand = Command
						DT.BeginLoadData()
						DA.Fill(DT)
						DT.EndLoadData()


						Dim rowCount As Integer = DT.Rows.Count
						' MaxRows is nullable, as .Value shows. With no value the comparison gives
						' Nothing, so no rows are trimmed. With a limit of 500 and 750 rows
						' returned, IsMaxRows is set and only the first 500 rows are kept.
						If rowCount > item.MaxRows Then
							item.IsMaxRows = True
							DT = (From row In DT.AsEnumerable() Take item.MaxRows.Value).CopyToDataTable()
						End If

						item.MasterData = DT

						CacheItemList.Add(item)

						item.Finalise(ErrorMessage, ProcessStartDateTime, Nothing, Nothing, Nothing, False)

					Catch sqlex As SqlException
						item.Finalise(ErrorMessage, ProcessStartDateTime, Nothing, Nothing, sqlex, False)
					Catch ex As Exception
						item.Finalise(ErrorMessage, ProcessStartDateTime, Nothing, ex, Nothing, False)
					Finally
						If Db IsNot Nothing Then
							Db.CloseConn()
						End If
						Db.Dispose()
						DA.Dispose()
					End Try

					If Not item.Success Then Return item

				End If

				' A cached item keeps its IsMaxRows flag, so this handler runs again on every
				' cache hit for a trimmed table, not only on the load that trimmed it.
				If item.IsMaxRows Then
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				End If

				Return item
			Finally
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

#Region " Cache Expiration "

	Public Class CacheExpiry

	End Class

#End Region

#Region " CacheItem "

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim ccspList As New List(Of SqlParameter)

				Return ccspList
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim ccspList As New List(Of SqlParameter)

				ccspList.AddRange(SQLParameters)

				Return ccspList
			End Get
		End Property


	End Class

#End Region

	Public Module Fields
		Public HASEXCHANGERATEIMPORT As String = "HASEXCHANGERATEIMPORT"
		Public HASINVALIDIMPORT As String = "HASINVALIDIMPORT"
		Public HASVALIDIMPORT As String = "HASVALIDIMPORT"
		Public INVALIDCOUNT As String = "INVALIDCOUNT"
		Public VALIDCOUNT As String = "VALIDCOUNT"
	End Module

End Namespace
