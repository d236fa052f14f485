' Fetches the by-client project efficiency list from usp_GetProjectEfficiency_ByClientList and
' keeps each result set in an in-memory cache held by the API instance. Get first drops expired
' entries, then looks for a cached entry whose stored filters cover the request. Only when nothing
' matches does it query the database, cap the rows at MaxRows and add the result to the cache.
' Cached or fresh, the result goes through ApplyLinq, which narrows it to the caller's client,
' group, team member, location and activity filters.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectEfficiency_ByClientList
Public Class API

#Region "Variables"

	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

	''' <summary>
	''' A BlockingCollection, so the TryTake and Add calls used during expiry are thread-safe.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ProjectEfficiency_ByClientList"

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one item carries this ID; IDs come from DateTime.Now.Ticks,
			' so two items created in the same tick would make this False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region "Construction"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Methods"

	''' <summary>
	''' Optional Boolean parameters that default to Nothing arrive as False, and every filter
	''' becomes part of the cache key on RetVal.
	''' </summary>
	Public Function [Get](Optional ClientID As Integer? = Nothing, Optional JobTitleGroupID As Integer? = Nothing, Optional ParentUserGroupID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional OfficeID As Integer? = Nothing, Optional OfficeID_ServiceLineID As Integer? = Nothing, Optional IsNotComplete As Boolean = Nothing, Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional IsComplete As Boolean = Nothing, Optional IsTeamMemberActive As Boolean = Nothing) As CacheItem
		Dim SpName As String = "usp_GetProjectEfficiency_ByClientList"

		' Starts as an unfilled item that carries the request's filters; if no cached match
		' replaces it, its MasterData stays Nothing, which triggers the query below.
		Dim RetVal As _
		 New CacheItem(ClientID, JobTitleGroupID, ParentUserGroupID, TeamMemberUID, LocationID, OfficeID, OfficeID_ServiceLineID, IsNotComplete, DateFrom, DateTo, IsComplete, IsTeamMemberActive)
		RetVal.ProcName = SpName
		RetVal.RootName = "ProjectEfficiency_ByClientList"
		RetVal.RootDisplayName = "ProjectEfficiency_ByClientList"

		Dim Message As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			'remove expired cache
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				' Each of the Count items is taken once and re-added only if it has not expired;
				' for example, with three items of which one has expired, three takes and two adds
				' leave two.
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

			' Ordering by latest expiry first means the most recently fetched matching entry wins.
			For Each f In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

				' A result cut at the row limit is incomplete, so it is reused only when every
				' filter matches exactly.
				If f.IsMaxRows Then
					'we always want the latest data if this rowset hit the rowcount limit
					If f.ClientID.ExactMatch(ClientID) AndAlso
					 f.JobTitleGroupID.ExactMatch(JobTitleGroupID) AndAlso
					 f.ParentUserGroupID.ExactMatch(ParentUserGroupID) AndAlso
					 f.TeamMemberUID.ExactMatch(TeamMemberUID) AndAlso
					 f.LocationID.ExactMatch(LocationID) AndAlso
					 f.OfficeID.ExactMatch(OfficeID) AndAlso
					 f.OfficeID_ServiceLineID.ExactMatch(OfficeID_ServiceLineID) AndAlso
					 f.IsNotComplete.ExactMatch(IsNotComplete) AndAlso
					 f.DateFrom.ExactMatch(DateFrom) AndAlso
					 f.DateTo.ExactMatch(DateTo) AndAlso
					 f.IsComplete.ExactMatch(IsComplete) AndAlso
					 f.IsTeamMemberActive.ExactMatch(IsTeamMemberActive) Then

						RetVal = f
						Exit For

					End If
				Else
					' For a complete result set, a cached filter with no value covers any
					' requested value, because ApplyLinq narrows the rows afterwards; for example,
					' an item cached without a ClientID can serve a request for client 5.
					If Not f.ClientID.HasValue OrElse f.ClientID.ExactMatch(ClientID) Then
						If Not f.JobTitleGroupID.HasValue OrElse f.JobTitleGroupID.ExactMatch(JobTitleGroupID) Then
							If Not f.ParentUserGroupID.HasValue OrElse f.ParentUserGroupID.ExactMatch(ParentUserGroupID) Then
								If Not f.TeamMemberUID.HasValue OrElse f.TeamMemberUID.ExactMatch(TeamMemberUID) Then
									If Not f.LocationID.HasValue OrElse f.LocationID.ExactMatch(LocationID) Then
										' These filters are not reapplied by ApplyLinq, so they
										' must match exactly; the exception is the active flag,
										' where a cached False covers either request but a cached
										' True serves only True.
										If f.OfficeID.ExactMatch(OfficeID) AndAlso
										 f.OfficeID_ServiceLineID.ExactMatch(OfficeID_ServiceLineID) AndAlso
										 f.IsNotComplete = IsNotComplete AndAlso
										 f.DateFrom.ExactMatch(DateFrom) AndAlso
										 f.DateTo.ExactMatch(DateTo) AndAlso
										 f.IsComplete = IsComplete AndAlso
										 (Not f.IsTeamMemberActive OrElse f.IsTeamMemberActive = IsTeamMemberActive) Then

											RetVal = f
											Exit For
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			Next

			If RetVal.MasterData Is Nothing Then

				' The creation tick doubles as the item's ID for CacheExists.
				RetVal.CacheItemID = DateTime.Now.Ticks
				' Timeout, expiry minutes and row cap are all looked up for this stored procedure.
				RetVal.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByClientList)
				RetVal.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByClientList)
				RetVal.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByClientList)

				Dim DB As New Connection
				Dim DA As New SqlDataAdapter
				Dim DT As New DataTable

				Dim tickStart As Long = DateTime.Now.Ticks

				RetVal.Parameters = RetVal.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception, so the general Catch records the
					' connection error through Finalise.
					If Not DB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(DB.ConnectionError)
					End If

					Dim Command = New SqlCommand With {
						 .Connection = DB.Conn,
						 .CommandType = CommandType.StoredProcedure,
						 .CommandTimeout = RetVal.QueryTimeout,
						 .CommandText = RetVal.ProcName
						}

					Command.Parameters.AddRange(RetVal.SQLParameters.ToArray)

					DA.SelectCommand = Command

					DT.BeginLoadData()
					DA.Fill(DT)
					DT.EndLoadData()

					Dim totalRows As Integer = DT.Rows.Count
					' With MaxRows 1000 and 1500 rows returned, only the first 1000 are kept and
					' the item is flagged as IsMaxRows.
					If totalRows > RetVal.MaxRows Then
						RetVal.IsMaxRows = True
						DT = DT.AsEnumerable().Take(RetVal.MaxRows.Value).CopyToDataTable()
					End If

					RetVal.MasterData = DT
					' Only a successful fill reaches this point, so failed queries are never
					' cached.
					CacheItemList.Add(RetVal)
					RetVal.Finalise(Message, tickStart, Nothing, Nothing, Nothing, False)

				Catch sqlex As SqlException

					' The error is recorded on the item; Finally still closes and disposes the
					' connection and adapter.
					RetVal.Finalise(Message, tickStart, Nothing, Nothing, sqlex, False)
					Exit Try

				Catch ex As Exception

					RetVal.Finalise(Message, tickStart, Nothing, ex, Nothing, False)
					Exit Try

				Finally
					DB?.CloseConn()
					DB.Dispose()
					DA.Dispose()
				End Try

				' An unsuccessful item is returned unfiltered, skipping ApplyLinq.
				If Not RetVal.Success Then
					Return RetVal
				End If

			End If

			' This also fires on cache hits, because a truncated item keeps its IsMaxRows flag.
			If RetVal.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(RetVal)
			End If

			' Only six of the filters are passed on; the rest were already enforced by the stored
			' procedure and the exact-match cache check.
			Return RetVal.ApplyLinq(ClientID, JobTitleGroupID, ParentUserGroupID, TeamMemberUID, LocationID, IsTeamMemberActive)

		Finally
			' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class

Public Class CacheExpiry

End Class

End Namespace
