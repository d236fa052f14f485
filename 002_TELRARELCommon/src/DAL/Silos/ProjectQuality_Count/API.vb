' Serves the result of usp_GetProjectQuality_Count from an in-memory cache kept in CacheItemList.
' Get first drops expired entries and then returns the entry with the latest expiry. Only when no
' entry is left does it open a connection with the credentials given to the constructor, run the
' procedure, cap the rows at MaxRows and add the new entry to the cache. The procedure takes no
' parameters, so one live entry serves every caller.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectQuality_Count
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProjectQuality_Count"
		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID; IDs come from
		''' Date.Now.Ticks when an entry is built.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get]() As CacheItem
			Dim resultItem = New CacheItem
			resultItem.ProcName = "usp_GetProjectQuality_Count"
			resultItem.RootName = "ProjectQuality_Count"
			resultItem.RootDisplayName = "ProjectQuality_Count"
			Dim RemoteUserID As String = Nothing


			Try
				' Takes each entry once, bounded by the count at loop start, and re-adds only
				' unexpired ones; the default queue order puts survivors back at the tail, so no
				' entry is visited twice.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next


				' With no parameters to match, the entry expiring last wins; on an empty cache
				' resultItem stays the new item with no MasterData.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					resultItem = item
					Exit For
				Next


				If resultItem.MasterData Is Nothing Then
					resultItem.CacheItemID = Date.Now.Ticks
					resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_Count)
					resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_Count)
					resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_Count)

					Dim DB As New Connection
					Dim Cmd As SqlCommand
					Dim DataAdapter As New SqlDataAdapter
					Dim DT As New DataTable
					Dim LogEventID As Long = DateTime.Now.Ticks
					resultItem.Parameters = resultItem.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						If Not DB.OpenConn(_appDbCredentials.Server,
										   _appDbCredentials.Database,
										   _appDbCredentials.UserName,
										   _appDbCredentials.Password) Then Throw New Exception(DB.ConnectionError)


						Cmd = New SqlCommand With {.Connection = DB.Conn,
												   .CommandType = CommandType.StoredProcedure,
												   .CommandTimeout = resultItem.QueryTimeout,
												   .CommandText = resultItem.ProcName}
						Cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
						DataAdapter.SelectCommand = Cmd

						DT.BeginLoadData()
						DataAdapter.Fill(DT)
						DT.EndLoadData()

						'Max Rows handling.
						Dim rowCount = DT.Rows.Count
						' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the
						' first 500 rows.
						If rowCount > resultItem.MaxRows Then
							resultItem.IsMaxRows = True
							DT = DT.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
						End If

						resultItem.MasterData = DT
						' Reached only after a successful fill, so a failed query is never cached.
						CacheItemList.Add(resultItem)
						resultItem.Finalise(RemoteUserID, LogEventID)

					Catch ex As SqlException
						resultItem.Finalise(RemoteUserID, LogEventID, sqlex:=ex)
					Catch ex As Exception
						resultItem.Finalise(RemoteUserID, LogEventID, vbex:=ex)
					Finally
						If DB IsNot Nothing Then DB.CloseConn()
						DB.Dispose()
						DataAdapter.Dispose()
					End Try


					' A failed fetch returns here and skips the max-rows handler; the outer
					' Finally still hides the hourglass.
					If resultItem.Success = False Then
						Return resultItem
					End If

				End If


				If resultItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
				End If


				Return resultItem

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem
		''' <summary>
		''' Built anew on each read and empty, because the procedure takes no inputs.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter)
			End Get
		End Property
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim listSQLParameter As New List(Of SqlParameter)
				listSQLParameter.AddRange(SQLParameters)
				Return listSQLParameter

			End Get
		End Property

	End Class

	Public Module Fields
		Public TODOCOUNT As String = "TODOCOUNT"
	End Module
End Namespace
