' Serves team leave list queries from an in-memory cache, and runs the usp_GetTeamLeave_List
' stored procedure only when no live cached result can answer them. Get first drops expired items
' from CacheItemList, then looks for a cached item whose filters cover the request. If none does,
' it queries the database with the stored credentials, caps the rows at MaxRows and caches the
' result. The final rows come from ApplyLinq on whichever item was chosen, and the hourglass and
' max-rows delegates on RENNONOR are signalled around the work.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TeamLeave_List
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TeamLeave_List"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item has this ID, so both a missing ID and a duplicated ID give
      ' False.
      Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional LeaveTypeID As Integer? = Nothing,
                       Optional LocationID As Integer? = Nothing,
                       Optional TeamMemberUID As Integer? = Nothing,
                       Optional IsApproved As Boolean = False,
                       Optional IsNotApproved As Boolean = False,
                       Optional LeaveYear As Integer? = Nothing,
                       Optional JobTitleID As Integer? = Nothing,
                       Optional FilterFromDate As Date? = Nothing,
                       Optional FilterToDate As Date? = Nothing,
                       Optional LeaveApproverUID As Integer? = Nothing) As CacheItem

    Dim ret As CacheItem = Nothing

    Const procName As String = "usp_GetTeamLeave_List"
    Const rootName As String = "TeamLeave_List"
    Const rootDisplayName As String = "TeamLeave_List"
    ' Starts as an empty item holding the requested filters and is replaced by a cached item on a
    ' hit; a null MasterData later marks a miss.
    Dim item As New CacheItem(LeaveTypeID, LocationID, TeamMemberUID, IsApproved, IsNotApproved, LeaveYear, JobTitleID, FilterFromDate, FilterToDate, LeaveApproverUID) With
      {
        .ProcName = procName,
        .RootName = rootName,
        .RootDisplayName = rootDisplayName}

    Dim callerFunction As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' Takes each item once and re-adds only those whose ExpiryDateTime is still in the future,
      ' so expired results are gone before the search; a failed TryTake just skips that pass.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Items with the latest expiry are tried first, so the newest matching result wins.
      For Each cacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
        ' A truncated result lacks the rows beyond MaxRows, so it can only answer a request with
        ' exactly the same filters.
        If cacheItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(cacheItem.LeaveTypeID, LeaveTypeID) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.LocationID, LocationID) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.TeamMemberUID, TeamMemberUID) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.IsApproved, IsApproved) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.IsNotApproved, IsNotApproved) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.LeaveYear, LeaveYear) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.JobTitleID, JobTitleID) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.FilterFromDate, FilterFromDate) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.FilterToDate, FilterToDate) AndAlso
             GeneralHelpers.ExactMatch(cacheItem.LeaveApproverUID, LeaveApproverUID) Then
            item = cacheItem
            Exit For
          End If
        Else
          ' An untruncated item whose filter was null or False is broader and can be narrowed by
          ' ApplyLinq. For example, an item built with every filter null serves a request for
          ' LocationID 3 with no dates. The dates must match exactly because ApplyLinq gets none.
          If (cacheItem.LeaveTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.LeaveTypeID, LeaveTypeID)) AndAlso
             (cacheItem.LocationID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.LocationID, LocationID)) AndAlso
             (cacheItem.TeamMemberUID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.TeamMemberUID, TeamMemberUID)) AndAlso
             (Not cacheItem.IsApproved OrElse cacheItem.IsApproved = IsApproved) AndAlso
             (Not cacheItem.IsNotApproved OrElse cacheItem.IsNotApproved = IsNotApproved) AndAlso
             (cacheItem.LeaveYear Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.LeaveYear, LeaveYear)) AndAlso
             (cacheItem.JobTitleID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.JobTitleID, JobTitleID)) AndAlso
             (GeneralHelpers.ExactMatch(cacheItem.FilterFromDate, FilterFromDate) AndAlso GeneralHelpers.ExactMatch(cacheItem.FilterToDate, FilterToDate)) AndAlso
             (cacheItem.LeaveApproverUID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.LeaveApproverUID, LeaveApproverUID)) Then
            item = cacheItem
            Exit For
          End If
        End If
      Next

      ' Still null means no cached item matched, so the database is queried.
      If item.MasterData Is Nothing Then
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamLeave_List)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamLeave_List)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamLeave_List)

        Dim conn As New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim queryID As Long = Date.Now.Ticks

        item.Parameters = item.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open becomes an exception, so the general Catch below records it through
          ' Finalise.
          If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
            Throw New System.Exception(conn.ConnectionError)
          End If

          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = item.QueryTimeout,
                                               .CommandText = item.ProcName}
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          Dim resultCount As Integer = dt.Rows.Count

          ' Example: with MaxRows 500 and 620 returned rows, the first 500 are kept and IsMaxRows
          ' is set, which limits later reuse to exact filter matches.
          If resultCount > item.MaxRows Then
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
          End If
          item.MasterData = dt

          ' Only reached after a successful fill, so failed queries never enter the cache.
          CacheItemList.Add(item)

          item.Finalise(callerFunction, queryID, Nothing, Nothing, Nothing, False)
        Catch sqlExceptionErr As SqlClient.SqlException
          item.Finalise(callerFunction, queryID, Nothing, Nothing, sqlExceptionErr, False)
        Catch exceptionErr As Exception
          item.Finalise(callerFunction, queryID, Nothing, exceptionErr, Nothing, False)
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          da.Dispose()
        End Try
        ' On failure the unfiltered item is returned directly, skipping ApplyLinq and the max-rows
        ' handler.
        If Not item.Success Then
          Return item
        End If
      End If

      ' Fires for cache hits as well as fresh queries whenever the chosen result was truncated.
      If item.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(item)
      End If

      ' Narrows the chosen rows to the requested filters; dates are not passed because matching
      ' already required them to be identical.
      ret = item.ApplyLinq(LeaveTypeID, LocationID, TeamMemberUID, IsApproved, IsNotApproved, LeaveYear, JobTitleID, LeaveApproverUID)

    Finally
      ' Runs on every exit, including early returns and exceptions, which propagate because there
      ' is no outer Catch; it runs even when Show was never invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

    Return ret
  End Function

End Class
End Namespace
