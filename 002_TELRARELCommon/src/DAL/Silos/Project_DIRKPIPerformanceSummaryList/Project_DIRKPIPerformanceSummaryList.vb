' Runs a stored procedure that returns a project KPI summary filtered by six values, and keeps
' each result table in an in-memory cache so that later calls with compatible filters can skip the
' database. API.Get first drops expired entries, then looks for a cached CacheItem whose filters
' cover the request, and queries the database only when none does. On success it returns the
' filtered copy that ApplyLinq makes, not the cached item itself. CacheItem carries the filter
' values, builds the SQL parameters from them and filters rows in memory by team role; Fields
' names the result columns that filter reads.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_DIRKPIPerformanceSummaryList

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Result tables from earlier fetches for this API instance. Get adds an entry only after
		''' its table is filled, and removes entries only in the expiry sweep.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Project_DIRKPIPerformanceSummaryList"
		''' <summary>
		''' True only when exactly one cached entry has this ID, so zero entries and duplicate IDs
		''' both give False. IDs are tick counts set at fetch time, and ApplyLinq copies them onto
		''' the items it returns, so a returned item's ID can be checked here.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
		''' <summary>
		''' Returns a filtered copy of a cached or freshly fetched table for these filters. If the
		''' fetch fails, the unfiltered item carrying the error is returned instead.
		''' </summary>
		Public Function [Get] _
		(
			Optional DateFrom As Nullable(Of DateTime) = Nothing,
			Optional DateTo As Nullable(Of DateTime) = Nothing,
			Optional OfficeID As Integer? = Nothing,
			Optional WorkflowTypeID As Integer? = Nothing,
			Optional HasNoParentProject As Boolean = Nothing,
			Optional TeamRoleID As Integer? = Nothing
		) As CacheItem
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
			' This is the candidate for a fresh fetch; it is replaced below if a usable cached
			' entry is found.
			Dim item = New CacheItem(DateFrom, DateTo, OfficeID, WorkflowTypeID, HasNoParentProject, TeamRoleID)

			item.ProcName = "usp_GetProject_DIRKPIPerformanceSummaryList"
			item.RootName = "Project_DIRKPIPerformanceSummaryList"
			item.RootDisplayName = "Project_DIRKPIPerformanceSummaryList"
			Dim errMsg As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				'Invalidate expired cache items.
				For n = 1 To CacheItemList.Count
					' Takes out each entry once, with Count read when the loop starts, and puts
					' back only entries whose ExpiryDateTime is still in the future. With the
					' collection's default queue order, re-added entries go to the back, so each
					' original entry is visited exactly once.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Entries are tried from the latest ExpiryDateTime down, so when several match,
				' the one that expires last is used.
				For Each cachedItem In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime) 'check cache before going to DB
					' A row-capped entry holds only its first MaxRows rows, so it is reused only
					' when all six filters pass ExactMatch. Any mismatch goes straight to the next
					' entry and skips the looser test below.
					If cachedItem.IsMaxRows Then 'can only apply Linq to a Max Rows dataset; a partial dataset is no use for a customised new Get
						If Not ExactMatch(cachedItem.DateFrom, DateFrom) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.DateTo, DateTo) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.OfficeID, OfficeID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.WorkflowTypeID, WorkflowTypeID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.HasNoParentProject, HasNoParentProject) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.TeamRoleID, TeamRoleID) Then
							Continue For
						End If
						item = cachedItem
						Exit For
					End If

					' An uncapped entry is reused when the date, office, workflow and
					' parent-project filters match. Its TeamRoleID may also be Nothing, meaning it
					' holds every team role and ApplyLinq can narrow it. Example: an entry fetched
					' with TeamRoleID Nothing serves a later call for TeamRoleID 3, and ExactMatch
					' is not consulted for that filter.
					If ExactMatch(cachedItem.DateFrom, DateFrom) AndAlso
						ExactMatch(cachedItem.DateTo, DateTo) AndAlso
						ExactMatch(cachedItem.OfficeID, OfficeID) AndAlso
						ExactMatch(cachedItem.WorkflowTypeID, WorkflowTypeID) AndAlso
						cachedItem.HasNoParentProject = HasNoParentProject Then
						If cachedItem.TeamRoleID Is Nothing OrElse ExactMatch(cachedItem.TeamRoleID, TeamRoleID) Then
							item = cachedItem
							Exit For
						End If
					End If
				Next

				' Cached entries always have a table, so reaching here means no cached entry was
				' chosen. The fetch uses per-procedure timeout, expiry and row-cap settings from
				' RENNONOR.DataLayer.
				If item.MasterData Is Nothing Then
					item.CacheItemID = DateTime.Now.Ticks
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceSummaryList)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceSummaryList)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceSummaryList)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim id = DateTime.Now.Ticks
					' Each read of SQLParameters builds new SqlParameter objects, so the command
					' below receives a separate list from the one stored on the item.
					item.Parameters = item.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						' A failed open is turned into an exception so that the general catch
						' below records it through Finalise.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)

						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' Limit maximum number of rows cached
						Dim rowCount = dt.Rows.Count
						' A MaxRows of Nothing means no cap. Example: with MaxRows 500 and 800
						' rows returned, the first 500 rows are kept and IsMaxRows is set. That
						' flag later limits reuse to exact matches and raises HandleDALIsMaxRows.
						If item.MaxRows IsNot Nothing AndAlso rowCount > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
						End If

						item.MasterData = dt
						' If the open or Fill throws, the catch blocks record the error and
						' nothing is added to the cache.
						CacheItemList.Add(item)
						item.Finalise(errMsg, id)
					Catch ex1 As SqlException
						' SqlException and other exceptions are passed to Finalise in different
						' argument positions.
						item.Finalise(errMsg, id, , , ex1)
					Catch ex2 As Exception
						item.Finalise(errMsg, id, , ex2)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed fetch skips filtering; the outer Finally still hides the hourglass.
					If Not item.Success Then Return item
				End If

				' This is raised on every call that uses a capped table, whether it is fresh or
				' cached.
				If item.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				End If

				' The cached entry keeps its full table, because the caller gets ApplyLinq's new
				' item.
				Return item.ApplyLinq(TeamRoleID)

			Finally
				' This runs on every exit, including cache hits where the hourglass was never
				' shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	''' <summary>
	''' Holds one request's filter values and result table, and derives from those values both the
	''' procedure parameters and the in-memory team-role filter.
	''' </summary>
	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property DateFrom As Nullable(Of DateTime)
		Public Property DateTo As Nullable(Of DateTime)
		Public Property OfficeID As Integer?
		Public Property WorkflowTypeID As Integer?
		Public Property HasNoParentProject As Boolean
		Public Property TeamRoleID As Integer?
		''' <summary>
		''' Builds a new list of six input parameters on every read; both dates are sent as SQL
		''' Date.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From
					{
						ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
						ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
						ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
						ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
						ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
						ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID)
					}
			End Get
		End Property

		''' <summary>
		''' A fresh copy of SQLParameters, so it always has six entries.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim result = New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()

		End Sub
		Public Sub New _
		(
			DateFrom As Nullable(Of DateTime),
			DateTo As Nullable(Of DateTime),
			OfficeID As Integer?,
			WorkflowTypeID As Integer?,
			HasNoParentProject As Boolean,
			TeamRoleID As Integer?
		)
			Me.DateFrom = DateFrom
			Me.DateTo = DateTo
			Me.OfficeID = OfficeID
			Me.WorkflowTypeID = WorkflowTypeID
			Me.HasNoParentProject = HasNoParentProject
			Me.TeamRoleID = TeamRoleID
		End Sub

		''' <summary>
		''' Returns a new item that carries this entry's cache details and a new table. That table
		''' holds only rows for the requested team role, or all rows when TeamRoleID is Nothing.
		''' This entry and its table are left unchanged.
		''' </summary>
		Public Function ApplyLinq _
		(
			TeamRoleID As Integer?
		) As CacheItem
			' The item is constructed with this entry's TeamRoleID, and the With clause then
			' replaces it with the requested one, so the result reports the filter that was
			' actually applied.
			Dim result = New CacheItem(DateFrom, DateTo, OfficeID, WorkflowTypeID, HasNoParentProject, Me.TeamRoleID) With {.TeamRoleID = TeamRoleID}
			'copy cache item details
			result.CacheItemID = CacheItemID
			result.CacheExpiryMins = CacheExpiryMins
			result.ExpiryDateTime = ExpiryDateTime
			result.ProcName = ProcName
			result.RootName = RootName
			result.RootDisplayName = RootDisplayName
			result.IsMaxRows = IsMaxRows

			' copy / filter data
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim linqItems As IEnumerable(Of DataRow)
				Try
					' Rows with a null TEAMROLEID never match a requested role, because comparing
					' Nothing with a number does not give True. The query runs lazily, first at
					' Count and again at CopyToDataTable.
					linqItems =
						From row In MasterData
						Where
							(result.TeamRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMROLEID) = result.TeamRoleID)
						Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Project_DIRKPIPerformanceSummaryList", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so when no row matches, the result
				' gets an empty clone with the same columns instead.
				If linqItems IsNot Nothing AndAlso linqItems.Count > 0 Then
					result.MasterData = linqItems.CopyToDataTable
				Else
					result.MasterData = MasterData.Clone		'returns DataTable with columns but no rows
				End If
			Else
				result.MasterData = MasterData.Copy
			End If
			Return result
		End Function

	End Class

	''' <summary>
	''' Column names of the procedure's result set; ApplyLinq reads TEAMROLEID through them.
	''' </summary>
	Public Module Fields
		Public PROJECTCOUNT As String = "PROJECTCOUNT"
		Public PROJECTPERCENT As String = "PROJECTPERCENT"
		Public TEAMROLENAME As String = "TEAMROLENAME"
		Public OFFICEID As String = "OFFICEID"
		Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
		Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
		Public TEAMROLEID As String = "TEAMROLEID"
		Public ROLEKPIREPORTSTATUSID As String = "ROLEKPIREPORTSTATUSID"
		Public ROLEKPIREPORTSTATUSNAME As String = "ROLEKPIREPORTSTATUSNAME"
	End Module


End Namespace
