' Loads forced-logout rows for a database user by running the
' usp_Permissions_GetDBUser_ForcedLogOut stored procedure, with an in-memory cache keyed by the
' DBUserID filter. Get first drops expired entries from CacheItemList, then reuses the matching
' entry with the latest expiry. Only when nothing matches does it open a connection, fill a
' DataTable, trim it to MaxRows and add the new item to the cache. Errors are handed to Finalise
' on the item, not thrown to the caller. The show-hourglass callback runs only on a database trip,
' but the hide callback runs on every return.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.DBUser_ForcedLogOut
Public Class API

#Region "Constants and Declarations"
  Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Cache"
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DBUser_ForcedLogOut"
#End Region

#Region "Indexers"
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id. Ids come from Date.Now.Ticks, so two
      ' items would share one only if both were created in the same tick.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New(appDbCredentials As AppDBCredentials)

    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Functions"
  Public Function [Get](
                        Optional ByVal DBUserID As Nullable(Of Int32) = Nothing
                      ) As CacheItem

    Dim cacheItem As New CacheItem(DBUserID) With {
      .ProcName = "usp_Permissions_GetDBUser_ForcedLogOut",
      .RootName = "DBUser_ForcedLogOut",
      .RootDisplayName = "DBUser_ForcedLogOut"
    }
    Dim errorStatement As String = Nothing

    Try

      ' Count is read once, and each pass takes one item and puts it back only if it has not
      ' expired. Each of the starting items is therefore visited once, and expired ones are
      ' dropped. With the default queue ordering, taken items go back at the tail.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' The latest expiry is checked first, so the newest matching entry wins. Both branches
      ' select only on an exact DBUserID match, so a truncated (IsMaxRows) entry is reused just
      ' like a complete one.
      For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
            cacheItem = item
            Exit For
          Else
            Continue For
          End If
        Else
          If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
            cacheItem = item
            Exit For
          End If
        End If
      Next

      ' Cached items get MasterData before they are added, so this is Nothing only when no cached
      ' entry matched.
      If cacheItem.MasterData Is Nothing Then

        cacheItem.CacheItemID = Date.Now.Ticks
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ForcedLogOut)

        Dim dbConn As New Framework.Connection
        Dim sqlCmd As SqlCommand
        Dim sqlAdapter As New SqlDataAdapter
        Dim gridData As New DataTable
        Dim gridDataCount As Int32
        ' Taken before the query and passed to Finalise with the result or error.
        Dim timeReturned As Long = Date.Now.Ticks

        ' SQLParameters builds new SqlParameter objects on each read, so the set stored here and
        ' the set bound to the command below are separate instances. A SqlParameter cannot sit in
        ' two parameter collections at once.
        cacheItem.Parameters = cacheItem.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          ' Raising here sends a connection failure to the general Catch, so it reaches Finalise
          ' as an ordinary exception.
          If Not (dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            Throw New Exception(dbConn.ConnectionError)
          End If

          sqlCmd = New SqlCommand With {
            .Connection = dbConn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = cacheItem.QueryTimeout,
            .CommandText = cacheItem.ProcName
          }
          sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
          sqlAdapter.SelectCommand = sqlCmd

          gridData.BeginLoadData()
          sqlAdapter.Fill(gridData)
          gridData.EndLoadData()

          gridDataCount = gridData.Rows.Count()

          ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only
          ' the first 500 rows are kept. If MaxRows is Nothing, the comparison is not True and
          ' nothing is trimmed.
          If gridDataCount > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            ' CopyToDataTable throws when there are no rows to copy, so MaxRows 0 with rows
            ' returned ends in the general Catch.
            gridData = gridData.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
          End If

          ' Store the DataTable
          cacheItem.MasterData = gridData
          ' Cache
          CacheItemList.Add(cacheItem)

          cacheItem.Finalise(errorStatement, timeReturned, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' SqlException goes in the fifth argument and other exceptions in the fourth, so
          ' Finalise can tell database errors from others.
          cacheItem.Finalise(errorStatement, timeReturned, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cacheItem.Finalise(errorStatement, timeReturned, Nothing, ex, Nothing, False)
        Finally
          If dbConn IsNot Nothing Then dbConn.CloseConn()
          dbConn.Dispose()
          sqlAdapter.Dispose()
        End Try

        ' Failed items return here, before the IsMaxRows handler is called.
        If Not cacheItem.Success Then Return cacheItem

      End If

      ' Runs for truncated cache hits as well as fresh queries, so each Get that returns a
      ' truncated result raises the handler.
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

      Return cacheItem

    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function
#End Region

End Class
End Namespace
