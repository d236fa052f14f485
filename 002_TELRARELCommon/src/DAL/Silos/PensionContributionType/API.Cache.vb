' Serves pension contribution type rows through an in-memory cache that is filled from the
' usp_GetPensionContributionType stored procedure. Get first runs the row-security and WebUID
' checks, then drops expired entries from CacheItemList and looks for a cached entry it can reuse.
' Only when none fits does it query the database and add the result to the list. Either way, the
' chosen entry goes through CacheItem.ApplyLinq, so the caller gets a separate copy filtered to
' the requested ID. CacheItemList is shared by every call on one API instance, and CacheExists
' looks entries up in it by their tick-based CacheItemID.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.PensionContributionType
Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  ''' <summary>
  ''' Shared store of loaded results; BlockingCollection keeps the concurrent TryTake and Add calls
  ''' in Get thread-safe.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "PensionContributionType"

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one stored entry carries the given ID; no match and duplicate
      ' matches both give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](
    Optional PensionContributionTypeID As Integer? = Nothing,
    Optional WebUID As Integer? = Nothing) As CacheItem

    Dim cacheItem As New CacheItem(PensionContributionTypeID)
    cacheItem.ProcName = "usp_GetPensionContributionType"
    cacheItem.RootName = "PensionContributionType"
    cacheItem.RootDisplayName = "PensionContributionType"

    Dim userName As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      '-----+
      ' RowSecurity Exit Conditions
      If Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' Under row security, a call without a WebUID gets back an item finalised with its last
        ' flag set, and no query is run.
        cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cacheItem
      End If

      '-----
      ' If WebUID exists then ensure that a username is returned (to ensure that WebUID is valid)
      If WebUID.HasValue Then
        Dim cacheItemUser As Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not cacheItemUser.Success Then
          cacheItem.Finalise(userName, Nothing, cacheItemUser.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cacheItem
        Else
          ' Only the first row of the user lookup is read; its composite user name is later handed
          ' to Finalise along with the query outcome.
          userName = cacheItemUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      '-----
      ' Remove any expired master data items
      '(do not redim the array - to preserve the synchronisation locking)
      For n = 1 To CacheItemList.Count
        ' The For bound is read once, so each entry present at the start is taken exactly once.
        ' With the collection's default queue order, unexpired entries go back to the end and
        ' expired ones are simply not re-added.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      '-----
      ' Return from cache if all conditions are met
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' Entries are tried newest expiry first. A truncated entry holds only part of the rows, so
        ' it is reused only on an exact ID match. A complete entry loaded without an ID holds
        ' every row and can answer any request; for example, a full load serves a later call for
        ' ID 7.
        If item.IsMaxRows Then
          If Not Common.Helpers.GeneralHelpers.ExactMatch(item.PensionContributionTypeID, PensionContributionTypeID) Then
            Continue For
          End If
          cacheItem = item
          Exit For
        Else
          If Not item.PensionContributionTypeID.HasValue OrElse
            Common.Helpers.GeneralHelpers.ExactMatch(item.PensionContributionTypeID, PensionContributionTypeID) Then
            cacheItem = item
            Exit For
          End If
        End If
      Next

      '-----
      ' Read and return the database if the local cached data is unavailable
      If cacheItem.MasterData Is Nothing Then

        ' No MasterData here means no cached entry was picked. The tick count becomes the ID that
        ' CacheExists searches for.
        cacheItem.CacheItemID = DateTime.Now.Ticks
        cacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPensionContributionType)
        cacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPensionContributionType)
        cacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPensionContributionType)

        '-----
        ' Read and return the database
        Dim conn As New Framework.Connection
        Dim command As SqlCommand

        Dim dataAdapter As New SqlDataAdapter
        Dim dataTable As New DataTable
        ' Taken before the connection opens, so the time passed to Finalise covers connecting as
        ' well as the query.
        Dim queryExecutedDateTicks As Long = DateTime.Now.Ticks

        '-----
        ' Create parameters
        cacheItem.Parameters = cacheItem.SQLParameters

        Try

          Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          command = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }

          command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
          dataAdapter.SelectCommand = command
          dataTable.BeginLoadData()
          dataAdapter.Fill(dataTable)
          dataTable.EndLoadData()

          Dim rowCount As Integer = dataTable.Rows.Count
          ' If MaxRows is Nothing, the nullable comparison yields Nothing and no trimming happens.
          ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
          ' rows are kept.
          If rowCount > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
          End If

          cacheItem.MasterData = dataTable

          ' The entry joins the shared list before Finalise, and only if nothing above threw; a
          ' failed query leaves the list unchanged.
          CacheItemList.Add(cacheItem)
          cacheItem.Finalise(userName, queryExecutedDateTicks, Nothing, Nothing, Nothing, False)

        Catch sex As SqlException
          ' SQL errors and other errors fill separate Finalise arguments; the failed item is
          ' returned below without filtering.
          cacheItem.Finalise(userName, queryExecutedDateTicks, Nothing, Nothing, sex, False)
        Catch ex As Exception
          cacheItem.Finalise(userName, queryExecutedDateTicks, Nothing, ex, Nothing, False)
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          dataAdapter.Dispose()
        End Try

        If Not cacheItem.Success Then
          Return cacheItem
        End If

      End If

      '-----
      ' Trigger the callback if IsMaxRows
      If cacheItem.IsMaxRows Then
        ' Fires for truncated entries whether they came from the cache or a fresh load, and
        ' receives the stored entry rather than the filtered copy.
        Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
      End If

      ' The stored entry itself is never handed out; ApplyLinq builds a new item with its own
      ' table.
      Return cacheItem.ApplyLinq(PensionContributionTypeID)

    Finally
      ' Runs on every exit, including the early returns that never showed the hourglass.
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
