' Runs a stored procedure for a project list filtered by six IDs, and caches each result table in
' memory so that later compatible requests are answered without the database. API.Get sweeps out
' expired entries, searches the rest for one whose filters cover the request, fetches only when
' none does, and returns the filtered copy made by ApplyLinq. Client, project status, project type
' and tax authority can be filtered in memory, so an entry cached with any of those as Nothing can
' serve narrower requests. Assignee and workflow status must pass ExactMatch, and a row-capped
' entry needs all six filters to match.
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

Namespace DAL.Silos.Project_FileholderList

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Tables from earlier fetches for this API instance; the expiry sweep in Get drains and
		''' refills this collection.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Project_FileholderList"
		''' <summary>
		''' True only for exactly one entry with this tick-based ID. ApplyLinq copies the ID onto
		''' returned items, so they can be checked here.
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
		''' On success, returns a filtered copy rather than the cached entry. On a failed fetch,
		''' returns the unfiltered item that holds the error.
		''' </summary>
		Public Function [Get] _
		(
			Optional AssignedToUID As Integer? = Nothing,
			Optional ClientID As Integer? = Nothing,
			Optional FilterWorkflowStatusID As Integer? = Nothing,
			Optional ProjectStatusID As Integer? = Nothing,
			Optional ProjectTypeID As Integer? = Nothing,
			Optional TaxAuthorityID As Integer? = Nothing
		) As CacheItem
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
			Dim item = New CacheItem(AssignedToUID, ClientID, FilterWorkflowStatusID, ProjectStatusID, ProjectTypeID, TaxAuthorityID)

			item.ProcName = "usp_GetProject_FileholderList"
			item.RootName = "Project_FileholderList"
			item.RootDisplayName = "Project_FileholderList"
			Dim errMsg As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				'Invalidate expired cache items.
				For n = 1 To CacheItemList.Count
					' Each entry is taken once and re-added only if it has not yet expired;
					' re-added entries go to the back, so none is visited twice.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' When several entries match, the one with the latest expiry is used.
				For Each cachedItem In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime) 'check cache before going to DB
					' A capped table lacks rows beyond MaxRows, so it cannot be narrowed further
					' and is reused only on an exact match of every filter.
					If cachedItem.IsMaxRows Then 'can only apply Linq to a Max Rows dataset; a partial dataset is no use for a customised new Get
						If Not ExactMatch(cachedItem.AssignedToUID, AssignedToUID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.ClientID, ClientID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.FilterWorkflowStatusID, FilterWorkflowStatusID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.ProjectStatusID, ProjectStatusID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.ProjectTypeID, ProjectTypeID) Then
							Continue For
						End If
						If Not ExactMatch(cachedItem.TaxAuthorityID, TaxAuthorityID) Then
							Continue For
						End If
						item = cachedItem
						Exit For
					End If

					' Example: an entry cached for AssignedToUID 7 with ClientID Nothing serves a
					' request for assignee 7 and ClientID 12, and ApplyLinq then keeps only
					' client-12 rows. An entry cached for ClientID 12 serves a request only if
					' ExactMatch accepts the requested ClientID against 12.
					If ExactMatch(cachedItem.AssignedToUID, AssignedToUID) Then
						If cachedItem.ClientID Is Nothing OrElse ExactMatch(cachedItem.ClientID, ClientID) Then
							If ExactMatch(cachedItem.FilterWorkflowStatusID, FilterWorkflowStatusID) Then
								If cachedItem.ProjectStatusID Is Nothing OrElse ExactMatch(cachedItem.ProjectStatusID, ProjectStatusID) Then
									If cachedItem.ProjectTypeID Is Nothing OrElse ExactMatch(cachedItem.ProjectTypeID, ProjectTypeID) Then
										If cachedItem.TaxAuthorityID Is Nothing OrElse ExactMatch(cachedItem.TaxAuthorityID, TaxAuthorityID) Then
											item = cachedItem
											Exit For
										End If
									End If
								End If
							End If
						End If
					End If
				Next

				' Only a table-less item, meaning no cache hit, is fetched. Its ID, timeout,
				' expiry minutes and row cap come from RENNONOR.DataLayer settings for this
				' procedure.
				If item.MasterData Is Nothing Then
					item.CacheItemID = DateTime.Now.Ticks
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_FileholderList)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_FileholderList)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_FileholderList)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim id = DateTime.Now.Ticks
					' SQLParameters builds new parameter objects on each read, so the command gets
					' its own list.
					item.Parameters = item.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						' Turning a failed open into an exception routes it to Finalise through
						' the general catch.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)

						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' Limit maximum number of rows cached
						Dim rowCount = dt.Rows.Count
						' Example: with MaxRows 200 and 350 rows returned, the first 200 rows are
						' cached and IsMaxRows is set. When MaxRows is Nothing, no cap applies.
						If item.MaxRows IsNot Nothing AndAlso rowCount > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
						End If

						item.MasterData = dt
						' The item is added to the cache only after its table is assigned; a throw
						' before this point leaves the cache unchanged.
						CacheItemList.Add(item)
						item.Finalise(errMsg, id)
					Catch ex1 As SqlException
						item.Finalise(errMsg, id, , , ex1)
					Catch ex2 As Exception
						item.Finalise(errMsg, id, , ex2)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' An unsuccessful item is returned unfiltered, and the outer Finally still
					' runs.
					If Not item.Success Then Return item
				End If

				' This fires for capped tables from both fresh fetches and cache hits.
				If item.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				End If

				' Only the four in-memory filters are passed, because assignee and workflow status
				' already matched the entry.
				Return item.ApplyLinq(ClientID, ProjectStatusID, ProjectTypeID, TaxAuthorityID)

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	''' <summary>
	''' Holds one request's six filter IDs and result table, and turns those IDs into procedure
	''' parameters and in-memory row filters.
	''' </summary>
	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property AssignedToUID As Integer?
		Public Property ClientID As Integer?
		Public Property FilterWorkflowStatusID As Integer?
		Public Property ProjectStatusID As Integer?
		Public Property ProjectTypeID As Integer?
		Public Property TaxAuthorityID As Integer?
		''' <summary>
		''' Builds a new list of six Int input parameters on every read, named like the procedure's
		''' arguments.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From
					{
						ParameterHelper.CreateParameter("AssignedToUID", SqlDbType.Int, ParameterDirection.Input, AssignedToUID),
						ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
						ParameterHelper.CreateParameter("FilterWorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, FilterWorkflowStatusID),
						ParameterHelper.CreateParameter("ProjectStatusID", SqlDbType.Int, ParameterDirection.Input, ProjectStatusID),
						ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
						ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID)
					}
			End Get
		End Property

		''' <summary>
		''' A copy of SQLParameters, so it always has six entries.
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
			AssignedToUID As Integer?,
			ClientID As Integer?,
			FilterWorkflowStatusID As Integer?,
			ProjectStatusID As Integer?,
			ProjectTypeID As Integer?,
			TaxAuthorityID As Integer?
		)
			Me.AssignedToUID = AssignedToUID
			Me.ClientID = ClientID
			Me.FilterWorkflowStatusID = FilterWorkflowStatusID
			Me.ProjectStatusID = ProjectStatusID
			Me.ProjectTypeID = ProjectTypeID
			Me.TaxAuthorityID = TaxAuthorityID
		End Sub

		''' <summary>
		''' Returns a new item with this entry's cache details and a new table filtered by the given
		''' IDs; this entry's table is not modified.
		''' </summary>
		Public Function ApplyLinq _
		(
			ClientID As Integer?,
			ProjectStatusID As Integer?,
			ProjectTypeID As Integer?,
			TaxAuthorityID As Integer?
		) As CacheItem
			' Inside this method ClientID, ProjectStatusID, ProjectTypeID and TaxAuthorityID are
			' the parameters, which shadow the properties. The result therefore takes the
			' requested values for those four, and this entry's assignee and workflow status.
			Dim result = New CacheItem(AssignedToUID, ClientID, FilterWorkflowStatusID, ProjectStatusID, ProjectTypeID, TaxAuthorityID)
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
					' A Nothing argument disables its filter. When a filter is given, rows whose
					' column is null are excluded, since comparing Nothing with a number is not
					' True. The query is evaluated lazily, at Count and again at CopyToDataTable.
					linqItems =
						From row In MasterData
						Where
							(ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = ClientID) AndAlso
							(ProjectStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.PROJECTSTATUSID) = ProjectStatusID) AndAlso
							(ProjectTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.PROJECTTYPEID) = ProjectTypeID) AndAlso
							(TaxAuthorityID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = TaxAuthorityID)
						Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Project_FileholderList", ex)
				End Try

				' CopyToDataTable rejects an empty sequence, so when no row matches, an empty
				' table with the same columns is used.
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

End Namespace
