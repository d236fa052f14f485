Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Search
	''' <summary>
	''' Holds this instance's in-memory cache of search results and serves Get calls from it,
	''' querying the stored procedure only on a cache miss.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' BlockingCollection lets concurrent Get calls take, add and enumerate items without extra
		''' locking.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxReturn_Search"

		''' <summary>
		''' True only when exactly one cached item has this ID, so duplicate IDs also give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Purges expired items, reuses a matching cached item or fills a new one from the
		''' database, then returns a copy filtered by ApplyLinq.
		''' </summary>
		Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional DBSearchText As String = Nothing) As CacheItem

			Dim CurrentCacheItem As New CacheItem(TaxReturnID, DBSearchText)
			CurrentCacheItem.ProcName = "usp_GetTaxReturn_Search"
			CurrentCacheItem.RootName = "TaxReturn_Search"
			CurrentCacheItem.RootDisplayName = "TDO"

			Dim ErrorString As String = Nothing

			Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				'Remove all expired cache items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Latest expiry first, so the most recently filled match wins.
				For Each CacheItemFromList As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' Truncated results are reused only for an exact match on both parameters. An
					' untruncated item with no TaxReturnID holds every row for its search text, so
					' it can serve any TaxReturnID. For example, a cached (Nothing, "smith") item
					' serves a request for (42, "smith"), and ApplyLinq filters it.
					If CacheItemFromList.IsMaxRows Then
						If Common.Helpers.GeneralHelpers.ExactMatch(CacheItemFromList.TaxReturnID, TaxReturnID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(CacheItemFromList.DBSearchText, DBSearchText) Then
							CurrentCacheItem = CacheItemFromList
							Exit For
						End If
					Else
						If Not CacheItemFromList.TaxReturnID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(CacheItemFromList.TaxReturnID, TaxReturnID) Then
							If CacheItemFromList.DBSearchText = DBSearchText Then
								CurrentCacheItem = CacheItemFromList
								Exit For
							End If
						End If
					End If

				Next

				' MasterData is still Nothing only when no cached item matched.
				If CurrentCacheItem.MasterData Is Nothing Then
					CurrentCacheItem.CacheItemID = DateTime.Now.Ticks
					CurrentCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Search)
					CurrentCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Search)
					CurrentCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Search)

					Dim DBConnection As New Connection
					Dim SelectCommand As SqlCommand
					Dim DataAdapter As New SqlDataAdapter
					Dim SQLData As New DataTable
					Dim ProcedureCacheItemID As Long = DateTime.Now.Ticks

					' SQLParameters is read again when the command is built, so the command gets
					' fresh parameter objects, not the ones stored here.
					CurrentCacheItem.Parameters = CurrentCacheItem.SQLParameters

					Try
						Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(DBConnection.ConnectionError)
						End If

						'Build
						SelectCommand = New SqlCommand With
							{
								.Connection = DBConnection.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = CurrentCacheItem.QueryTimeout,
								.CommandText = CurrentCacheItem.ProcName
							}
						SelectCommand.Parameters.AddRange(CurrentCacheItem.SQLParameters.ToArray)

						'Execute
						DataAdapter.SelectCommand = SelectCommand
						' BeginLoadData turns off notifications, index upkeep and constraints
						' while Fill loads the rows.
						SQLData.BeginLoadData()
						DataAdapter.Fill(SQLData)
						SQLData.EndLoadData()

						Dim RowCount As Integer = SQLData.Rows.Count
						' With MaxRows 500 and 620 rows returned, the item is flagged and keeps
						' only the first 500. A null MaxRows makes the comparison Nothing, which
						' If treats as false.
						If RowCount > CurrentCacheItem.MaxRows Then
							CurrentCacheItem.IsMaxRows = True
							SQLData = SQLData.AsEnumerable().Take(CurrentCacheItem.MaxRows.Value).CopyToDataTable
						End If
						CurrentCacheItem.MasterData = SQLData

						' Fill errors throw before this line, so a failed query is never cached.
						CacheItemList.Add(CurrentCacheItem)

						CurrentCacheItem.Finalise(ErrorString, ProcedureCacheItemID, Nothing, Nothing, Nothing, False)

					Catch CommandException As SqlException
						CurrentCacheItem.Finalise(ErrorString, ProcedureCacheItemID, Nothing, Nothing, CommandException, False)

					Catch GeneralException As Exception
						CurrentCacheItem.Finalise(ErrorString, ProcedureCacheItemID, Nothing, GeneralException, Nothing, False)

					Finally
						If DBConnection IsNot Nothing Then DBConnection.CloseConn()
						DBConnection.Dispose()
						DataAdapter.Dispose()
					End Try

					' When Success is false, the unfiltered item is returned without calling
					' ApplyLinq.
					If Not CurrentCacheItem.Success Then Return CurrentCacheItem
				End If

				If CurrentCacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CurrentCacheItem)

				' The requested TaxReturnID narrows a broader cached item down to the rows asked
				' for.
				Return CurrentCacheItem.ApplyLinq(TaxReturnID)

			Finally
				' Runs on every return path, including cache hits where the hourglass was never
				' shown.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits Framework.CacheItem

#Region "Constructors"
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(TaxReturnID As Integer?, DBSearchText As String)

			Me.TaxReturnID = TaxReturnID
			Me.DBSearchText = DBSearchText

		End Sub
#End Region

#Region "Cache Field Declarations"

		Public Property TaxReturnID As Integer?

		Public Property DBSearchText As String

#End Region

#Region "Parameters Handling"
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter)(
				) From {
					DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID),
					DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get

				'Linq runs on the cache, not the database, using the same parameters is the simplest approach
				'some repositories use different parameters for linq than for the sql, examine the proc and the repository layer
				'to determine if different parameters apply

				Dim Param As List(Of SqlParameter) = New List(Of SqlParameter)
				Param.AddRange(Me.SQLParameters)

				Return Param

			End Get
		End Property

#End Region

#Region "Linq"

		''' <summary>
		''' The result's TaxReturnID is replaced by the argument, so the filter uses the requested
		''' ID rather than the cached item's ID.
		''' </summary>
		Public Function ApplyLinq(TaxReturnID As Integer?) As CacheItem
			Dim ResultCacheItem As CacheItem = New CacheItem(
				Me.TaxReturnID,
				Me.DBSearchText
			)
			With ResultCacheItem
				.TaxReturnID = TaxReturnID
				.CacheItemID = CacheItemID
				.CacheExpiryMins = CacheExpiryMins
				.ExpiryDateTime = ExpiryDateTime
				.ProcName = ProcName
				.RootName = RootName
				.RootDisplayName = RootDisplayName
				.IsMaxRows = IsMaxRows
			End With
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim OuterLinqResult As IEnumerable(Of DataRow)
				Try
					Dim L = (From row In MasterData.AsEnumerable()
						Where
							' A null requested ID keeps every row. Otherwise rows must equal it,
							' and rows with a null TAXRETURNID give Nothing, so they are dropped.
							ResultCacheItem.TaxReturnID Is Nothing OrElse
							row.Field(Of Integer?)(Fields.TAXRETURNID) = ResultCacheItem.TaxReturnID
						Select row)
					OuterLinqResult = L
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_Search", ex)
				End Try

				' Count runs the query and CopyToDataTable runs it again. An empty match falls
				' back to Clone because CopyToDataTable throws on no rows.
				If OuterLinqResult IsNot Nothing AndAlso OuterLinqResult.Count > 0 Then
					ResultCacheItem.MasterData = OuterLinqResult.CopyToDataTable()
				Else
					ResultCacheItem.MasterData = MasterData.Clone()
				End If

			Else
				ResultCacheItem.MasterData = MasterData.Copy()
			End If
			Return ResultCacheItem
		End Function

#End Region
	End Class
End Namespace
