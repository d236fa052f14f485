' Loads the rows of usp_GetExchangeRate_ValidImport into a DataTable and caches it for a
' configured number of minutes in a collection owned by each API instance. Get removes expired
' entries and returns the newest remaining one. Only when none is left does it run the procedure,
' cap the rows and add the result to the cache. Success and failure are both recorded through
' Finalise. Hourglass and max-rows hooks on Helpers.RENNONOR are called around the load.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.DataTableExtensions


Namespace DAL.Silos.ExchangeRate_ValidImport

	Public Class API

#Region " Cache Settings "
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = _
   New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "ExchangeRate_ValidImport"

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
			item.ProcName = "usp_GetExchangeRate_ValidImport"
			item.RootName = "ExchangeRate_ValidImport"
			item.RootDisplayName = "ExchangeRate_ValidImport"

			Dim ErrorMessage As String = Nothing
			' Stamped on every call, cache hits included, before any cache or database work.
			Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				'Clear expired cache items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				For Each c As CacheItem In CacheItemList.OrderByDescending(Function(misc) misc.ExpiryDateTime)
					item = c
					Exit For
				Next

				If item.MasterData Is Nothing Then
					' The tick count at load time becomes the ID that the CacheExists indexer
					' looks for.
					item.CacheItemID = Date.Now.Ticks
					item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRate_ValidImport)
					item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRate_ValidImport)
					item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRate_ValidImport)

					Dim Db As New Connection
					Dim Command As SqlCommand
					Dim DA As New SqlDataAdapter
					Dim DT As New DataTable

					Dim ProcessStartDateTime As Long = Date.Now.Ticks

					' SQLParameters builds a new empty list on each read. Parameters and the
					' command therefore get separate lists, and the procedure receives no
					' arguments.
					item.Parameters = item.SQLParameters

					Try
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						If Not Db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Db.ConnectionError)

						Command = New SqlCommand
						Command.Connection = Db.Conn
						Command.CommandType = Data.CommandType.StoredProcedure
						' SqlCommand.CommandTimeout is in seconds. The value comes from the
						' per-procedure settings read above.
						Command.CommandTimeout = item.QueryTimeout
						Command.CommandText = item.ProcName

						Command.Parameters.AddRange(item.SQLParameters.ToArray)

						DA.SelectCommand = Command
						DT.BeginLoadData()
						DA.Fill(DT)
						DT.EndLoadData()


						Dim rowCount As Integer = DT.Rows.Count
						If rowCount > item.MaxRows Then
							item.IsMaxRows = True
							DT = (From row In DT.AsEnumerable() Take item.MaxRows.Value).CopyToDataTable()
						End If

						item.MasterData = DT

						' Only a fill that threw nothing reaches this line, so failed loads never
						' enter the cache. The item is cached before Finalise runs on it.
						CacheItemList.Add(item)

						item.Finalise(ErrorMessage, ProcessStartDateTime, Nothing, Nothing, Nothing, False)

					Catch sqlex As SqlException
						' SQL errors go in the fifth argument of Finalise and other exceptions in
						' the fourth, so the two kinds reach Finalise in separate slots.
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

	''' <summary>
	''' Public String fields, each holding its own name as its value. This set has no error-message
	''' fields, unlike the invalid-import silo.
	''' </summary>
	Public Module Fields
		Public CALENDARYEAR As String = "CALENDARYEAR"
		Public CURRENCYCODE As String = "CURRENCYCODE"
		Public EXCHANGERATE As String = "EXCHANGERATE"
		Public EXCHANGERATESOURCENAME As String = "EXCHANGERATESOURCENAME"
		Public IMPORTID As String = "IMPORTID"
		Public ROWNO As String = "ROWNO"
		Public TREASURYEXCHANGERATE As String = "TREASURYEXCHANGERATE"
		Public TREASURYEXCHANGERATESOURCENAME As String = "TREASURYEXCHANGERATESOURCENAME"
	End Module


End Namespace
