' Reads client extension types for an optional ID, using an in-memory cache of CacheItem objects
' before going to the database. Get removes expired entries, reuses the surviving entry whose
' ClientExtensionTypeID matches, and on a miss runs the stored procedure, limits the rows and
' caches the result. CacheExists finds entries by their tick-based ID. Save and Delete in
' API_Save.vb are part of this partial class and use the same credentials given to the
' constructor.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.ClientExtensionType
Partial Public Class API

	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

	Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientExtensionType"
	''' <summary>
	''' Requires exactly one match, so duplicate tick IDs would make this return False.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
	Public Function [Get](
			Optional ClientExtensionTypeID As Int32? = Nothing
		) As CacheItem
		Dim Item As New CacheItem(ClientExtensionTypeID)
		Item.ProcName = "usp_GetClientExtensionType"
		Item.RootName = "ClientExtensionType"
		Item.RootDisplayName = "ClientExtensionType"

		Dim strUser As String = Nothing

		Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		Try
			'The retrieval process excludes Expired cached items
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			'Return unexpired cached master data if found
			For Each cachedItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				If cachedItem.IsMaxRows Then
					If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientExtensionTypeID, ClientExtensionTypeID) Then Continue For
					Item = cachedItem
					Exit For
				Else
					If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientExtensionTypeID, ClientExtensionTypeID) Then
						Item = cachedItem
						Exit For
					End If
				End If
			Next

			' Reused items already carry MasterData, so this block runs only when nothing matched.
			If Item.MasterData Is Nothing Then
				' Stamps the ID that CacheExists looks up.
				Item.CacheItemID = DateTime.Now.Ticks
				Item.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.TableID.ClientExtensionType) 'seconds
				Item.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.TableID.ClientExtensionType)
				Item.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.TableID.ClientExtensionType)

				Dim cn As New Framework.Connection
				Dim cmd As SqlClient.SqlCommand, da As New SqlClient.SqlDataAdapter, dt As New DataTable, startTicks As Long = DateTime.Now.Ticks

				' SQLParameters builds a fresh list on each read, so this stored copy and the
				' command's parameters are separate lists.
				Item.Parameters = Item.SQLParameters

				Try
					Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
					If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

					'get the data
					cmd = New SqlClient.SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Item.QueryTimeout, .CommandText = Item.ProcName}
					cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()
					'trim datatable if MaxRows set
					If dt.Rows.Count > Item.MaxRows Then
						Item.IsMaxRows = True
						dt = dt.AsEnumerable.Take(Item.MaxRows).CopyToDataTable
					End If

					'set results
					Item.MasterData = dt

					' Only a completed fill is cached; an exception before this line skips it.
					CacheItemList.Add(Item)

					Item.Finalise(strUser, startTicks)

				Catch ex As SqlClient.SqlException
					Item.Finalise(strUser, startTicks, sqlEx:=ex)
				Catch ex As Exception
					Item.Finalise(strUser, startTicks, ex:=ex)
				Finally
					If cn IsNot Nothing Then cn.CloseConn()
					cn.Dispose()
					da.Dispose()
				End Try

				' Failure returns early, skipping the max-rows handler.
				If Not Item.Success Then Return Item
			End If

			' Applies to reused cached items as well as fresh ones.
			If Item.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Item)

			Return Item

		Finally
			' Hides the hourglass on every path out of Get, whether or not it was shown.
			Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace
