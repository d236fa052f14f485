' Serves the month-of-year list from the parameterless `usp_GetMonthOfYear` stored procedure
' through an in-memory cache. `API.Get` checks the caller and drops expired entries. It returns
' any surviving cached entry, preferring the latest expiry. Otherwise it queries the database,
' truncates the result to the configured row limit and adds it to the cache. There is no filtering
' step, so every call is answered by the same cached data.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.MonthOfYear
''' <summary>
''' Cache entry for the whole month list. It has no ID or filter property.
''' </summary>
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	''' <summary>
	''' The procedure takes no arguments, so this list and `LinqParameters` are always empty.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter)
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim result As New List(Of SqlClient.SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property

	Public Sub New()
	End Sub
End Class

Public Class CacheExpiry
End Class

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "MonthOfYear"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one cached entry has this ID, which was taken from
	''' `DateTime.Now.Ticks` at load time.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ByVal WebUID? As Integer = Nothing) As CacheItem
		Dim sr As New CacheItem

		sr.ProcName = "usp_GetMonthOfYear"
		sr.RootName = "MonthOfYear"
		sr.RootDisplayName = "MonthOfYear"
		Dim callingUser As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' Without `WebUID` under row security, the call returns before the cache or database
			' is touched.
			If RENNONOR.IsRowSecurity Then
				If Not WebUID.HasValue Then
					sr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return sr
				End If
			End If

			If WebUID.HasValue Then
				Dim usr As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If Not usr.Success Then
					sr.Finalise(callingUser, Nothing, usr.ExtendedErrorMessage, Nothing, Nothing, False)
					Return sr
				End If
				callingUser = usr.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

			' Each original item is taken once and only unexpired ones are re-added, so stale
			' month lists leave the cache before lookup.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next
			' With no parameters, any surviving entry fits. The one expiring last is chosen.
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
				sr = cachedItem
				Exit For
			Next

			' Still unset only when no cached entry was found, so the database is queried.
			If sr.MasterData Is Nothing Then

				sr.CacheItemID = DateTime.Now.Ticks
				sr.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMonthOfYear)
				sr.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMonthOfYear)
				sr.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMonthOfYear)

				Dim conn As New Framework.Connection() 'shouldn't use the context connection
				Dim cmd As SqlClient.SqlCommand
				Dim da As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim startDate As Long = DateTime.Now.Ticks

				sr.Parameters = sr.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = sr.QueryTimeout,
						.CommandText = sr.ProcName
					}
					cmd.Parameters.AddRange(sr.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					Dim returnedRows As Integer = dt.Rows.Count
					' Rows beyond `MaxRows` are dropped and `IsMaxRows` is set, which later
					' triggers `HandleDALIsMaxRows`.
					If returnedRows > sr.MaxRows Then
						sr.IsMaxRows = True
						dt = dt.AsEnumerable.Take(sr.MaxRows).CopyToDataTable
					End If

					sr.MasterData = dt
					CacheItemList.Add(sr)

					sr.Finalise(callingUser, startDate)

				Catch ex As SqlClient.SqlException
					sr.Finalise(callingUser, startDate, Nothing, Nothing, ex)
				Catch ex As Exception
					sr.Finalise(callingUser, startDate, Nothing, ex)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				If Not sr.Success Then
					Return sr
				End If

			End If

			If sr.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(sr)
			End If

			' Returns the cached instance itself, so callers share the `MasterData` table held in
			' `CacheItemList`.
			Return sr
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class

''' <summary>
''' Column names of the rows returned by `usp_GetMonthOfYear`.
''' </summary>
Public Module Fields
	Public MONTHNAME As String = "MONTHNAME"
	Public MONTHOFYEARID As String = "MONTHOFYEARID"
End Module
End Namespace
