' Reads, saves and deletes extension type rows through stored procedures, keeping read results in
' an in-memory cache. Get first drops expired entries, then looks for a cached result whose
' parameters cover the request. On a miss it runs usp_GetExtensionType, caps the rows, caches the
' result and then hands back a filtered copy via CacheItem.ApplyLinq. Save and Delete run their
' procs directly and, whatever the outcome, clear this silo's cache and the related silos' caches
' through CacheExpiry, so a later Get reloads from the database. Each public call stamps
' RENNONOR.LastActivityDateTime and hides the hourglass callback on the way out.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExtensionType
 Public Class API
#Region "Properties"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Cached Get results; entries are removed here when they expire, and the whole list is cleared
  ''' by CacheExpiry after any save or delete.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ExtensionType"
#End Region
#Region "Proc calls"
  ''' <summary>
  ''' Default indexed property: True only when exactly one cached entry has this CacheItemID, so a
  ''' missing ID and a duplicate ID both give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
  Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  ''' <summary>
  ''' Returns a separate CacheItem built by ApplyLinq rather than the cached instance; on a failed
  ''' load it returns the item built for the query, with its error state set by Finalise.
  ''' </summary>
  Public Function [Get](Optional TaxAuthorityID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional FilterProjectTypeID As Integer? = Nothing) As CacheItem
    Dim cacheResult As New CacheItem(TaxAuthorityID, IsActive, FilterProjectTypeID) With {.ProcName = "usp_GetExtensionType",
                                                                       .RootName = "ExtensionType",
                                                                       .RootDisplayName = "ExtensionType"}
    Dim errorMessage As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' Rotates the list once: each entry is taken off and put back only if it has not expired, so
      ' expired entries drop out before the search. The loop bound is read once, so entries added
      ' meanwhile are not re-checked.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next
      ' Newest expiry first, so the most recently loaded matching entry wins.
      For Each existingItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated result lacks rows, so it can only serve exactly the same parameters.
        If existingItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID) OrElse Not GeneralHelpers.ExactMatch(existingItem.IsActive, IsActive) OrElse Not GeneralHelpers.ExactMatch(existingItem.FilterProjectTypeID, FilterProjectTypeID) Then Continue For
        Else
          ' A full result can serve a narrower request: a cached entry with no TaxAuthorityID, or
          ' with IsActive False, holds all rows for that field, and ApplyLinq filters them later.
          ' For example, a cached (Nothing, False, 5) serves a request for (12, True, 5).
          ' FilterProjectTypeID is never filtered in memory, so it must match.
          If existingItem.TaxAuthorityID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID) Then Continue For
          If existingItem.IsActive AndAlso existingItem.IsActive <> IsActive Then Continue For
          If Not GeneralHelpers.ExactMatch(existingItem.FilterProjectTypeID, FilterProjectTypeID) Then Continue For
        End If
        cacheResult = existingItem
        Exit For
      Next
      ' No match leaves MasterData Nothing, which marks a cache miss; the per-proc timeout, expiry
      ' and row limit come from RENNONOR.DataLayer.
      If cacheResult.MasterData Is Nothing Then
        ' Ticks give each new entry an ID that CacheExists can look up.
        cacheResult.CacheItemID = Date.Now.Ticks
        cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.Procs.usp_GetExtensionType)
        cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.Procs.usp_GetExtensionType)
        cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.Procs.usp_GetExtensionType)

        Dim cnSQL As New Framework.Connection, cmdSQL As SqlClient.SqlCommand, adpSQL As New SqlClient.SqlDataAdapter, datTable As New DataTable
        Dim resultID As Long = Date.Now.Ticks
        cacheResult.Parameters = cacheResult.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not cnSQL.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnSQL.ConnectionError)
          cmdSQL = New SqlClient.SqlCommand With {.Connection = cnSQL.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheResult.QueryTimeout, .CommandText = cacheResult.ProcName}
          cmdSQL.Parameters.AddRange(cacheResult.SQLParameters.ToArray())
          adpSQL.SelectCommand = cmdSQL
          datTable.BeginLoadData()
          adpSQL.Fill(datTable)
          datTable.EndLoadData()
          Dim returnedRows As Integer = datTable.Rows.Count
          ' Rows beyond MaxRows are dropped and the entry is flagged. For example, MaxRows 500
          ' with 620 rows returned keeps the first 500 and sets IsMaxRows, which limits later
          ' reuse to exact matches.
          If returnedRows > cacheResult.MaxRows Then
            cacheResult.IsMaxRows = True
            datTable = datTable.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable
          End If
          cacheResult.MasterData = datTable
          Me.CacheItemList.Add(cacheResult)
          cacheResult.Finalise(errorMessage, resultID)
        Catch ex As SqlClient.SqlException
          cacheResult.Finalise(errorMessage, resultID, , , ex)
        Catch ex As Exception
          cacheResult.Finalise(errorMessage, resultID, , ex)
        Finally
          cnSQL?.CloseConn()
          cnSQL.Dispose()
          adpSQL.Dispose()
        End Try
        ' A failed load returns here without filtering, so the caller can read its error state.
        If Not cacheResult.Success Then Return cacheResult
      End If
      ' Runs for cache hits as well as fresh loads, so every truncated result is reported.
      If cacheResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
      ' Filters the cached table down to the requested TaxAuthorityID and IsActive into a new
      ' table, leaving the cached entry untouched.
      Return cacheResult.ApplyLinq(TaxAuthorityID, IsActive)
    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
  ''' <summary>
  ''' Runs usp_SaveExtensionType and returns the ExtensionTypeID that the proc writes back, in
  ''' ReturnValue.
  ''' </summary>
  Public Function Save(ExtensionDueDay As Integer?, ExtensionDueMonthID As Integer?, ExtensionTypeID As Integer?, ExtensionTypeName As String, IsActive As Boolean, TaxAuthorityID As Integer?, ExtensionDueYearOffset As Integer?) As Framework.ProcResult
    Dim result As Framework.ProcResult, errorMessage As String = Nothing, sqlParams As New List(Of SqlClient.SqlParameter)
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionDueDay", SqlDbType.Int, ParameterDirection.Input, ExtensionDueDay))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionDueMonthID", SqlDbType.Int, ParameterDirection.Input, ExtensionDueMonthID))
      ' InputOutput so the proc can write the saved row's ID back into this parameter.
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ExtensionTypeID))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionTypeName", SqlDbType.VarChar, ParameterDirection.Input, ExtensionTypeName))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionDueYearOffset", SqlDbType.Int, ParameterDirection.Input, ExtensionDueYearOffset))
      result = New Framework.ProcResult With {.ProcName = "usp_SaveExtensionType", .RootName = "ExtensionType", .Parameters = sqlParams, .ProcType = Constants.Enums.ProcType.SAVE}
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cnSQL As New Framework.Connection, cmdSQL As SqlClient.SqlCommand, resultID As Long = Date.Now.Ticks
      Try
        If Not cnSQL.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnSQL.ConnectionError)
        cmdSQL = New SqlClient.SqlCommand With {.Connection = cnSQL.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.Procs.usp_SaveExtensionType), .CommandText = result.ProcName}
        cmdSQL.Parameters.AddRange(sqlParams.ToArray())
        cmdSQL.ExecuteNonQuery()
        ' A null output is turned into an exception that is caught below, so the result is
        ' finalised as a failure.
        If cmdSQL.Parameters("@ExtensionTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ExtensionTypeID")
        result.ReturnValue = DirectCast(cmdSQL.Parameters("@ExtensionTypeID").Value, Integer?)
        result.Finalise(errorMessage, resultID)
      Catch ex As SqlClient.SqlException
        result.Finalise(errorMessage, resultID, , , ex)
      Catch ex As Exception
        result.Finalise(errorMessage, resultID, , ex)
      Finally
        ' Caches are cleared even when the save fails, so no reader keeps data that may be stale.
        CacheExpiry.ExpireSaveRelatedCache()
        cnSQL?.CloseConn()
        cnSQL.Dispose()
      End Try
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
    Return result
  End Function
  ''' <summary>
  ''' Runs usp_DeleteExtensionType for one ID; Finalise records the outcome in the returned
  ''' ProcResult.
  ''' </summary>
  Public Function Delete(ExtensionTypeID As Integer?) As Framework.ProcResult
    Dim result As Framework.ProcResult, errorMessage As String = Nothing, sqlParams As New List(Of SqlClient.SqlParameter)
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ExtensionTypeID))
      result = New Framework.ProcResult With {.ProcName = "usp_DeleteExtensionType", .RootName = "ExtensionType", .Parameters = sqlParams, .ProcType = Constants.Enums.ProcType.DELETE}
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cnSQL As New Framework.Connection, resultID As Long = Date.Now.Ticks
      Try
        If Not cnSQL.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnSQL.ConnectionError)
        Dim cmdSQL As New SqlClient.SqlCommand With {.Connection = cnSQL.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.Procs.usp_DeleteExtensionType), .CommandText = result.ProcName}
        cmdSQL.Parameters.AddRange(sqlParams.ToArray())
        cmdSQL.ExecuteNonQuery()
        result.Finalise(errorMessage, resultID)
      Catch ex As SqlClient.SqlException
        result.Finalise(errorMessage, resultID, , , ex)
      Catch ex As Exception
        result.Finalise(errorMessage, resultID, , ex)
      Finally
        ' As in Save, related caches are cleared whatever the outcome.
        CacheExpiry.ExpireDeleteRelatedCache()
        cnSQL?.CloseConn()
        cnSQL.Dispose()
      End Try
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
    Return result
  End Function
#End Region
 End Class
End Namespace
