' Serves rows of usp_GetProjectQuality_List for an optional ProjectID from an in-memory cache of
' CacheItem entries keyed by ProjectID. Get records the activity time and drops expired entries.
' It then reuses the latest-expiring entry whose ProjectID matches. Otherwise it opens a
' connection with the constructor's credentials, runs the procedure with ProjectID as its only
' parameter, trims the result to MaxRows and caches it. CacheItem carries ProjectID and rebuilds
' the parameter list from it.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectQuality_List
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProjectQuality_List"
		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID, which is set from
		''' Date.Now.Ticks.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' A ProjectID of Nothing is stored on the new item as is and later handed to
		''' CreateParameter unchanged.
		''' </summary>
		Public Function [Get](Optional ProjectID As Integer? = Nothing) As CacheItem
			Dim resultItem = New CacheItem(ProjectID)
			resultItem.ProcName = "usp_GetProjectQuality_List"
			resultItem.RootName = "ProjectQuality_List"
			resultItem.RootDisplayName = "ProjectQuality_List"
			Dim RemoteUserID As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Each entry is taken once, bounded by the starting count, and only unexpired ones
				' are re-added to the tail of the queue.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next


				' Newest expiry first; an entry is reused only when GeneralHelpers.ExactMatch
				' accepts its ProjectID against the requested one, and truncated and full entries
				' get the same test.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) Then
							resultItem = item
							Exit For
						End If
					ElseIf GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) Then
						resultItem = item
						Exit For
					End If
				Next


				' No match: build a fresh entry, reading the timeout, expiry minutes and row cap
				' for this procedure from RENNONOR.DataLayer.
				If resultItem.MasterData Is Nothing Then
					resultItem.CacheItemID = Date.Now.Ticks
					resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_List)
					resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_List)
					resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_List)

					Dim DB As New Connection
					Dim Cmd As SqlCommand
					Dim DataAdapter As New SqlDataAdapter
					Dim DT As New DataTable
					Dim LogEventID As Long = DateTime.Now.Ticks
					' SQLParameters creates new SqlParameter objects on every read, so Parameters
					' and the command's AddRange get separate instances; a SqlParameter may belong
					' to only one SqlParameterCollection.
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
						' Example: MaxRows 1000 with 1200 rows for ProjectID 7 stores the first
						' 1000 and flags IsMaxRows; that truncated entry is then served until it
						' expires.
						If rowCount > resultItem.MaxRows Then
							resultItem.IsMaxRows = True
							DT = DT.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
						End If

						resultItem.MasterData = DT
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


					' A failed fetch returns here without caching or the max-rows handler.
					If resultItem.Success = False Then
						Return resultItem
					End If

				End If


				' Covers both fresh and cached truncated entries, so the handler fires on every
				' call that returns one.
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
		''' Cache key for this entry and the value of the procedure's only parameter.
		''' </summary>
		Public Property ProjectID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID)}
			End Get
		End Property
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim listSQLParameter As New List(Of SqlParameter)
				listSQLParameter.AddRange(SQLParameters)
				Return listSQLParameter

			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(ProjectID As Integer?)
			Me.ProjectID = ProjectID
		End Sub

	End Class

	Public Module Fields
		Public PROJECTID As String = "PROJECTID"
		Public PROJECTQUALITYID As String = "PROJECTQUALITYID"
		Public PROJECTQUALITYSTATUSNAME As String = "PROJECTQUALITYSTATUSNAME"
		Public QUALITYTEAMROLENAME As String = "QUALITYTEAMROLENAME"
		Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
		Public TEAMROLENAME As String = "TEAMROLENAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
		Public COMPOSITECOMMSQUALITYRATINGTEXT As String = "COMPOSITECOMMSQUALITYRATINGTEXT"
		Public COMPOSITEPAPERQUALITYRATINGTEXT As String = "COMPOSITEPAPERQUALITYRATINGTEXT"
		Public COMPOSITESHORTASSESSMENTNOTES As String = "COMPOSITESHORTASSESSMENTNOTES"
		Public COMPOSITEWORKQUALITYRATINGTEXT As String = "COMPOSITEWORKQUALITYRATINGTEXT"
		Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
		Public COMPLETEDUSERDISPLAYNAME As String = "COMPLETEDUSERDISPLAYNAME"
		Public CANEDITPROJECTQUALITY As String = "CANEDITPROJECTQUALITY"
		Public COMPOSITEEFFICIENCYHOURS As String = "COMPOSITEEFFICIENCYHOURS"
		Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
		Public CLIENTID As String = "CLIENTID"
		Public TEAMROLEID As String = "TEAMROLEID"
		Public ISNOTREQUIRED As String = "ISNOTREQUIRED"
		Public ISTODO As String = "ISTODO"
	End Module
End Namespace
