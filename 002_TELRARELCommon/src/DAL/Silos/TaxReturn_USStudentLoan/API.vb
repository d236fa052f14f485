' Reads and saves a tax return's US student loan answer through stored procedures, behind an
' in-memory cache and user security checks. Get first discards expired cache items and reuses one
' whose TaxReturnID matches. Otherwise it queries the database, caps the row count and stores the
' result. Every result passes through ApplyLinq, so callers get rows filtered for their WebUID.
' Save checks role and row permissions and optionally records a change-log entry built by
' comparing old and new values. It then runs the save procedure and expires related caches, so
' later Get calls refetch.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_USStudentLoan

#Region "API"

Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Cache Members"

  ''' <summary>
  ''' This collection is thread-safe and shared by every Get call on this instance; unexpired items
  ''' stay here until a later Get drops them.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_USStudentLoan"

  ''' <summary>
  ''' This returns true only when exactly one cached item has the given ID; none, or duplicates,
  ''' give false.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region "Constructors"

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Get"

  ''' <summary>
  ''' When row security is on and no WebUID is given, the item is finalised at once, without any
  ''' query or cache lookup.
  ''' </summary>
  Public Function [Get](Optional TaxReturnID As Int32? = Nothing, Optional WebUID As Int32? = Nothing) As CacheItem
    Dim cache As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxReturn_USStudentLoan", .RootName = "TaxReturn_USStudentLoan", .RootDisplayName = "TDO"}
    Dim currentUserComposite As String = Nothing

    Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
        cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cache
      End If

      If WebUID IsNot Nothing Then
        Dim row = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not row.Success Then
          cache.Finalise(currentUserComposite, Nothing, row.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cache
        End If
        ' The user's composite name is passed to each Finalise call, so every outcome below is
        ' tagged with that user.
        currentUserComposite = row.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      ' Each item is taken once and put back only if it has not expired, so expired items leave
      ' the collection. The loop count is read once, so items added meanwhile by other callers are
      ' not looped over.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      ' Items with the latest expiry are checked first. An item is reused only when its
      ' TaxReturnID exactly matches, whether or not it was truncated.
      For Each filteredItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If filteredItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(filteredItem.TaxReturnID, TaxReturnID) Then Continue For
          cache = filteredItem
          Exit For
        End If
        If GeneralHelpers.ExactMatch(filteredItem.TaxReturnID, TaxReturnID) Then
          cache = filteredItem
          Exit For
        End If
      Next

      ' A null MasterData means nothing was reused, so a fresh item gets a tick-based ID and its
      ' timeout, expiry and row limit before querying.
      If cache.MasterData Is Nothing Then
        cache.CacheItemID = DateTime.Now.Ticks
        cache.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(16871)
        cache.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(16871)
        cache.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(16871)

        Dim connection As New Framework.Connection
        Dim command As SqlClient.SqlCommand
        Dim adaptor As New SqlClient.SqlDataAdapter
        Dim table As New DataTable
        Dim callStart As Long = DateTime.Now.Ticks
        cache.Parameters = cache.SQLParameters

        Try
          Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
          command = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cache.QueryTimeout, .CommandText = cache.ProcName}
          command.Parameters.AddRange(cache.SQLParameters.ToArray)
          adaptor.SelectCommand = command
          table.BeginLoadData()
          adaptor.Fill(table)
          table.EndLoadData()
          ' If MaxRows is 500 and the procedure returns 620 rows, IsMaxRows is set and only the
          ' first 500 rows are kept.
          If table.Rows.Count > cache.MaxRows Then
            cache.IsMaxRows = True
            table = table.AsEnumerable.Take(cache.MaxRows.Value).CopyToDataTable
          End If
          cache.MasterData = table
          ' The unfiltered table is cached before security filtering, so a single query can serve
          ' users with different client rights.
          CacheItemList.Add(cache)
          cache.Finalise(currentUserComposite, callStart, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          cache.Finalise(currentUserComposite, callStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cache.Finalise(currentUserComposite, callStart, Nothing, ex, Nothing, False)
        Finally
          If connection IsNot Nothing Then connection.CloseConn()
          connection.Dispose()
          adaptor.Dispose()
        End Try

        ' A failed query returns the unfiltered item, so callers see its error instead of a
        ' filtered copy.
        If Not cache.Success Then Return cache
      End If

      If cache.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cache)
      ' Callers always receive a filtered copy, never the cached instance itself.
      Return cache.ApplyLinq(WebUID)
    Finally
      ' Because this runs in Finally, the hourglass is hidden on every return path, including the
      ' early security returns.
      Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

#Region "Save"

  ''' <summary>
  ''' TaxReturnID is sent as InputOutput, and the value the procedure writes back becomes
  ''' pr.ReturnValue.
  ''' </summary>
  Public Function Save(TaxReturnID As Int32?, USStudentLoanYNAnswerID As Int32?, WebUID As Int32?, Optional ClientID As Int32? = Nothing) As Framework.ProcResult
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim currentUserComposite As String = Nothing
    ' isCreate is true whenever a TaxReturnID is passed. Only then is the stored row fetched for
    ' comparison, and it also picks the change-log action code.
    Dim isCreate As Boolean = Not TaxReturnID Is Nothing
    Dim changeLogging As Boolean = Helpers.RENNONOR.HasChangeLog

    Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      params.Add(Helpers.ParameterHelper.CreateParameter("USStudentLoanYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USStudentLoanYNAnswerID))
      params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
      Dim pr As New Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_USStudentLoan", .RootName = "TaxReturn_USStudentLoan", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

      ' This matches Get: with row security on, a missing WebUID ends the save before any database
      ' work.
      If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
        pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return pr
      End If

      If WebUID IsNot Nothing Then
        'security check - RowSecurity basic check
        Dim row = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not row.Success Then
          pr.Finalise(currentUserComposite, Nothing, row.ExtendedErrorMessage, Nothing, Nothing, False)
          Return pr
        End If
        currentUserComposite = row.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        changeLogging = row.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
        ' If the role check succeeds but returns no rows, the user lacks edit rights and the save
        ' stops with that message.
        row = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, row.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not row.Success Then
          pr.Finalise(currentUserComposite, Nothing, row.ExtendedErrorMessage, Nothing, Nothing, False)
          Return pr
        ElseIf GeneralHelpers.IsEmpty(row.Data) Then
          pr.Finalise(currentUserComposite, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return pr
        End If
        'security check - Standard RowSecurity check (is they have item in their RowSecurity list)
        row = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not row.Success Then
          pr.Finalise(currentUserComposite, Nothing, row.ExtendedErrorMessage, Nothing, Nothing, False)
          Return pr
        ElseIf GeneralHelpers.IsEmpty(row.Data) Then
          pr.Finalise(currentUserComposite, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return pr
        End If
      End If

      Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
      Dim changeLogger As New Helpers.ChangeLogHelper(isCreate, False, False)
      Dim currentCache As CacheItem = Nothing
      Dim parentID As Int32? = Nothing
      Dim parentName As String = Nothing
      Dim current_TaxReturnID As Int32? = Nothing
      Dim API_USStudentLoanYNAnswerID As Int32? = Nothing
      ' The user's own change-log flag replaces the global one when a WebUID is given.
      If changeLogging Then
        If isCreate Then
          currentCache = Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.Get(TaxReturnID, WebUID)
          If Not currentCache.Success Then
            pr.Finalise(Nothing, Nothing, currentCache.ExtendedErrorMessage, Nothing, Nothing, False)
            Return pr
          End If
          If GeneralHelpers.IsNotEmpty(currentCache.Data) Then
            current_TaxReturnID = currentCache.Data.Rows(0).Field(Of Int32?)(Fields.TAXRETURNID)
            API_USStudentLoanYNAnswerID = currentCache.Data.Rows(0).Field(Of Int32?)(Fields.USSTUDENTLOANYNANSWERID)
          End If
        End If
        changeLogger.Compare(NameOf(TaxReturnID), TaxReturnID, current_TaxReturnID, Nothing, Nothing, False)
        ' Besides the raw IDs, the comparison also records each answer's display name, looked up
        ' through YNAnswer. A null ID skips the lookup and gives a null name.
        changeLogger.Compare("US Student Loan Interest?", USStudentLoanYNAnswerID, API_USStudentLoanYNAnswerID, If(USStudentLoanYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, USStudentLoanYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(API_USStudentLoanYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, API_USStudentLoanYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
      End If

      Dim connection As New Framework.Connection
      Dim command As SqlClient.SqlCommand
      Dim callStart As Long = DateTime.Now.Ticks

      Try
        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
        command = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(16872), .CommandText = pr.ProcName}
        command.Parameters.AddRange(params.ToArray)
        command.ExecuteNonQuery()
        ' A DBNull output means the procedure did not report the saved row, so the save is treated
        ' as failed.
        If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
        pr.ReturnValue = command.Parameters("@TaxReturnID").Value
        ' Outside the web context, the cache-expiry record is saved so that cached data elsewhere
        ' can be refreshed.
        If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(16872)
        pr.Finalise(currentUserComposite, callStart, Nothing, Nothing, Nothing, False)
      Catch ex As SqlClient.SqlException
        pr.Finalise(currentUserComposite, callStart, Nothing, Nothing, ex, False)
      Catch ex As Exception
        pr.Finalise(currentUserComposite, callStart, Nothing, ex, Nothing, False)
      Finally
        ' Related caches are expired even when the save fails. Because of this, the Get below
        ' refetches instead of reusing stale rows.
        CacheExpiry.ExpireSaveRelatedCache()
        ' A change-log entry is written only after a successful save with detected changes. It
        ' uses the refetched row's full name as the entry's label.
        If changeLogging AndAlso pr.Success AndAlso changeLogger.HasChanges Then
          Dim newCache As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.Get(pr.ReturnValue, WebUID)
          Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isCreate, 2, 1), changeLogger.ChangeText, pr.ReturnValue, GeneralHelpers.SafeRows(newCache.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), parentID, parentName, 9232, WebUID, Nothing, Nothing)
        End If
        If connection IsNot Nothing Then connection.CloseConn()
        connection.Dispose()
      End Try
      Return pr
    Finally
      Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class

#End Region

End Namespace
