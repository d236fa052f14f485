' Serves marital-status rows from the `usp_GetMaritalStatus` stored procedure through an in-memory
' cache. `API.Get` checks the caller, drops expired cache entries and looks for a reusable entry.
' If none is found, it queries the database, truncates the result at the configured row limit and
' caches it. It then hands back a copy produced by `CacheItem.ApplyLinq`, filtered to the
' requested ID. The `CacheItem` fields carry both the SQL parameter and the in-memory filter, so
' one entry fetched without an ID can answer later requests for any single ID.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.MaritalStatus
''' <summary>
''' One cache entry, where `MaritalStatusID` is both the stored procedure argument and the row
''' filter. A Nothing ID means the unfiltered set.
''' </summary>
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	Public Property MaritalStatusID As Integer?

	''' <summary>
	''' Builds a fresh list on each read, so adding it to a command never shares parameter objects
	''' between commands.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
				Helpers.ParameterHelper.CreateParameter("MaritalStatusID", SqlDbType.Int, ParameterDirection.Input, MaritalStatusID)
			}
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

	Public Sub New(MaritalStatusID As Integer?)
		Me.MaritalStatusID = MaritalStatusID
	End Sub

	''' <summary>
	''' Returns a new entry and never the cached one. Its `MasterData` holds only the rows matching
	''' the given ID, or all rows when the ID is Nothing. Properties not copied below, such as
	''' `MaxRows` and `QueryTimeout`, are not carried over.
	''' </summary>
	Public Function ApplyLinq(MaritalStatusID As Integer?) As CacheItem
		' The constructor value is overwritten at once, so the result reports the requested ID
		' rather than the ID the cached data was fetched with.
		Dim result As New CacheItem(Me.MaritalStatusID)
		result.MaritalStatusID = MaritalStatusID

		result.CacheItemID = CacheItemID
		result.CacheExpiryMins = CacheExpiryMins
		result.ExpiryDateTime = ExpiryDateTime
		result.ProcName = ProcName
		result.RootName = RootName
		result.RootDisplayName = RootDisplayName
		result.IsMaxRows = IsMaxRows

		' `LinqParameters` always holds one parameter here, so filtering always runs and the
		' full-copy branch is not reached.
		If (LinqParameters IsNot Nothing) AndAlso (LinqParameters.Count > 0) Then
			Dim rows As IEnumerable(Of DataRow)
			Try
				rows = (From row In MasterData
						Where (Not result.MaritalStatusID.HasValue OrElse (result.MaritalStatusID.HasValue AndAlso (row.Field(Of Integer?)(Fields.MARITALSTATUSID) = result.MaritalStatusID)))
						Select row)
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for MaritalStatus", ex)
			End Try
			' `CopyToDataTable` throws on an empty sequence. When there are no matches, `Clone`
			' returns an empty table that keeps the columns.
			If (rows IsNot Nothing) AndAlso (rows.Count > 0) Then
				result.MasterData = rows.CopyToDataTable()
			Else
				result.MasterData = MasterData.Clone()
			End If
		Else
			result.MasterData = MasterData.Copy()
		End If

		Return result
	End Function

End Class

Public Class CacheExpiry
End Class

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "MaritalStatus"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	''' `Get(3)` can be answered from a cached unfiltered entry, which `ApplyLinq` then narrows to
	''' the rows with ID 3.
	''' </summary>
	Public Function [Get](Optional ByVal MaritalStatusID? As Integer = Nothing, Optional ByVal WebUID? As Integer = Nothing) As CacheItem
		Dim sr As New CacheItem(MaritalStatusID)
		sr.ProcName = "usp_GetMaritalStatus"
		sr.RootName = "MaritalStatus"
		sr.RootDisplayName = "MaritalStatus"
		Dim callingUser As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			' Under row security, a call without `WebUID` returns at once without touching the
			' cache or the database.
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

			' Takes out each item once and puts back only unexpired ones. With the default queue
			' backing, the loop runs exactly the original count.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
				' Truncated data may lack rows, so it is reused only for an identical ID.
				If cachedItem.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(cachedItem.MaritalStatusID, MaritalStatusID) Then Continue For
					sr = cachedItem
					Exit For
				End If
				' A complete unfiltered entry can serve any ID. Otherwise the ID must match.
				If Not cachedItem.MaritalStatusID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.MaritalStatusID, MaritalStatusID) Then
					sr = cachedItem
					Exit For
				End If
			Next

			If sr.MasterData Is Nothing Then

				' Ticks give the ID that `CacheExists` looks for.
				sr.CacheItemID = DateTime.Now.Ticks
				sr.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMaritalStatus)
				sr.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMaritalStatus)
				sr.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMaritalStatus)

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
					' For example, with `MaxRows` 500 and 650 rows returned, the first 500 are
					' kept and the entry is flagged as truncated.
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

			Return sr.ApplyLinq(MaritalStatusID)
		Finally
			' Runs on every exit, including the early returns made before the hourglass was shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class

Public Module Fields
	Public MARITALSTATUSID As String = "MARITALSTATUSID"
	Public MARITALSTATUSNAME As String = "MARITALSTATUSNAME"
	Public ISMARRIED As String = "ISMARRIED"
	Public ISOTHER As String = "ISOTHER"
End Module
End Namespace
