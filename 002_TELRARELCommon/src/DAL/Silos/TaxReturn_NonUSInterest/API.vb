' Reads and saves the non-US interest answer of a tax return through stored procedures, keeping
' read results in an in-memory cache that all callers of this instance share. Get checks row
' security, purges expired entries, and reuses a cached result for the same TaxReturnID or loads a
' fresh one. It then returns a copy filtered by the web user's client rights. Save runs the user,
' role and row security checks and can compare old and new values for the change log. It then
' executes the save procedure, expires related caches and writes the change log. Database and
' security failures are reported through Finalise on the returned object.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxReturn_NonUSInterest
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Thread-safe list of loaded results; Get removes expired items from it and adds each newly
  ''' loaded item.
  ''' </summary>
  Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_NonUSInterest"
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one item carries the id, so duplicate ids also give False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
    Dim mNewCacheItem = New CacheItem(TaxReturnID)
    mNewCacheItem.ProcName = "usp_GetTaxReturn_NonUSInterest"
    mNewCacheItem.RootName = "TaxReturn_NonUSInterest"
    mNewCacheItem.RootDisplayName = "TDO"
    Dim mWebUserName As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' With row security on, a call without a WebUID is finalised at once, without touching the
      ' cache or the database.
      If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
        mNewCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return mNewCacheItem
      Else
        If WebUID IsNot Nothing Then
          Dim ds = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not ds.Success Then
            mNewCacheItem.Finalise(mWebUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
            Return mNewCacheItem
          Else
            ' The first row of the user lookup supplies the composite user name that is passed to
            ' Finalise.
            mWebUserName = ds.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If
      End If
      ' Takes each item once and re-adds only those that have not expired. The default
      ' BlockingCollection is queue-ordered, so re-added items go to the back, and Count
      ' iterations visit each original item once when no other thread changes the list meanwhile.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next
      ' The newest expiry is checked first, so the freshest entry for a TaxReturnID wins. Both
      ' branches match on TaxReturnID alone, so a truncated entry is reused like a complete one.
      For Each mCachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) (item.ExpiryDateTime))
        If mCachedItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(mCachedItem.TaxReturnID, TaxReturnID) Then
            mNewCacheItem = mCachedItem : Exit For
          End If
        Else
          If GeneralHelpers.ExactMatch(mCachedItem.TaxReturnID, TaxReturnID) Then
            mNewCacheItem = mCachedItem : Exit For
          End If
        End If
      Next
      ' A new item still has no MasterData, so this branch runs only when no cached match was
      ' found.
      If mNewCacheItem.MasterData Is Nothing Then
        ' The tick count at load time becomes the cache id that CacheExists checks.
        mNewCacheItem.CacheItemID = DateTime.Now.Ticks
        mNewCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSInterest)
        mNewCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSInterest)
        mNewCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSInterest)
        Dim mConn As New Framework.Connection
        Dim mDA As New SqlClient.SqlDataAdapter
        Dim mDT As New DataTable
        ' Holds the start time in ticks, despite the name; Finalise receives this value.
        Dim mExecutionMilliseconds As Long = DateTime.Now.Ticks
        ' SQLParameters is read twice, once here for the record and again for the command, and
        ' each read builds a new list.
        mNewCacheItem.Parameters = mNewCacheItem.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not mConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(mConn.ConnectionError)
          Else
            Dim mCommand As New SqlClient.SqlCommand With {.Connection = mConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = mNewCacheItem.QueryTimeout, .CommandText = mNewCacheItem.ProcName}
            mCommand.Parameters.AddRange(mNewCacheItem.SQLParameters.ToArray)
            mDA.SelectCommand = mCommand
            mDT.BeginLoadData()
            mDA.Fill(mDT)
            mDT.EndLoadData()
            ' MaxRows is nullable. When it is Nothing, the comparison yields Nothing, which If
            ' treats as False, so nothing is truncated. Example: with MaxRows 500 and 620 rows
            ' fetched, the first 500 are kept and IsMaxRows is set.
            If mDT.Rows.Count > mNewCacheItem.MaxRows Then
              mNewCacheItem.IsMaxRows = True
              mDT = mDT.AsEnumerable.Take(mNewCacheItem.MaxRows.Value).CopyToDataTable
            End If
            mNewCacheItem.MasterData = mDT
            ' The full, unfiltered table goes into the shared cache; per-user filtering happens
            ' only on the returned copy.
            CacheItemList.Add(mNewCacheItem)
            mNewCacheItem.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, Nothing, Nothing, False)
          End If
        Catch ex As SqlClient.SqlException
          ' SqlExceptions and other exceptions are passed in different Finalise argument
          ' positions.
          mNewCacheItem.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, Nothing, ex, False)
        Catch ex As Exception
          mNewCacheItem.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, ex, Nothing, False)
        Finally
          If mConn IsNot Nothing Then
            mConn.CloseConn()
          End If
          mConn.Dispose()
          mDA.Dispose()
        End Try
        ' On failure, the item is returned before any row-security filtering.
        If Not mNewCacheItem.Success Then
          Return mNewCacheItem
        End If
      End If
      ' Lets the host react to a truncated result, whether it was just loaded or came from the
      ' cache.
      If mNewCacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(mNewCacheItem)
      End If
      ' On this path, callers get a new CacheItem from ApplyLinq, so changing its table does not
      ' alter the cached table.
      Return mNewCacheItem.ApplyLinq(WebUID)
    Finally
      ' Runs on every exit, including the early returns before the hourglass was shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
  Public Function Save( _
    ByVal TaxReturnID As Integer?, _
    ByVal NonUSInterestYNAnswerID As Integer?, _
    ByVal WebUID As Integer?, _
    Optional ByVal ClientID As Integer? = Nothing _
  ) As ProcResult
    Dim mParameters As New List(Of SqlClient.SqlParameter)
    Dim mResult As ProcResult
    Dim mWebUserName As String = Nothing
    ' True whenever a TaxReturnID is supplied. It selects the old-value lookup below and the
    ' change-log action code 2 rather than 1.
    Dim mIsInsert As Boolean = TaxReturnID IsNot Nothing
    Dim mHasChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' InputOutput lets the procedure return the saved TaxReturnID, which is read back after
      ' execution.
      mParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      mParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NonUSInterestYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSInterestYNAnswerID))
      mParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
      mResult = New ProcResult With {.ProcName = "usp_SaveTaxReturn_NonUSInterest", .RootName = "TaxReturn_NonUSInterest", .Parameters = mParameters, .ProcType = Constants.Enums.ProcType.SAVE}
      ' Same gate as in Get: with row security on, a save without a WebUID stops before any
      ' database work.
      If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
        mResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return mResult
      End If
      If WebUID IsNot Nothing Then
        Dim ds As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not ds.Success Then
          mResult.Finalise(mWebUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return mResult
        End If
        mWebUserName = ds.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        ' The user-level flag replaces the global HasChangeLog setting for this save.
        mHasChangeLog = ds.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
        ' The user's role must have full access for the fixed key 561; an empty result means the
        ' user has no edit permission.
        ds = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ds.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
        If Not ds.Success Then
          mResult.Finalise(mWebUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return mResult
        End If
        If GeneralHelpers.IsEmpty(ds.Data) Then
          mResult.Finalise(mWebUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return mResult
        End If
        ' Row security is checked against the optional ClientID, and an empty result denies the
        ' edit.
        ds = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not ds.Success Then
          mResult.Finalise(mWebUserName, Nothing, ds.ExtendedErrorMessage, Nothing, Nothing, False)
          Return mResult
        End If
        If GeneralHelpers.IsEmpty(ds.Data) Then
          mResult.Finalise(mWebUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return mResult
        End If
      End If
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cl As New ChangeLogHelper(mIsInsert, False, False)
      Dim mOldData As CacheItem = Nothing
      Dim mOldClientID As Integer? = Nothing
      Dim mOldClientName As String = Nothing
      Dim mOldTaxReturnID As Integer? = Nothing
      Dim mOldNonUSInterestYNAnswerID As Integer? = Nothing
      ' Old values are read through Get, so they may come from the cache and are filtered by the
      ' same user's row rights. With no prior row, they stay Nothing for the comparison.
      If mHasChangeLog Then
        If mIsInsert Then
          mOldData = RENNONOR.DataLayer.TaxReturn_NonUSInterest.Get(TaxReturnID, WebUID)
          If Not mOldData.Success Then
            mResult.Finalise(Nothing, Nothing, mOldData.ExtendedErrorMessage, Nothing, Nothing, False)
            Return mResult
          Else
            If GeneralHelpers.IsNotEmpty(mOldData.Data) Then
              mOldTaxReturnID = mOldData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSInterest.Fields.TAXRETURNID)
              mOldNonUSInterestYNAnswerID = mOldData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSInterest.Fields.NONUSINTERESTYNANSWERID)
            End If
          End If
        End If
        cl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, mOldTaxReturnID, Nothing, Nothing, False)
        ' Answer names are looked up for both IDs to give readable change text. The
        ' null-conditional gives Nothing when SafeRows returns Nothing.
        cl.Compare(Of Integer?)("Non-US Bank Interest Earned?", NonUSInterestYNAnswerID, mOldNonUSInterestYNAnswerID, If(NonUSInterestYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSInterestYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(mOldNonUSInterestYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, mOldNonUSInterestYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)
      End If
      Dim mConn As New Framework.Connection
      Dim mExecutionMilliseconds As Long = DateTime.Now.Ticks
      Try
        If Not mConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(mConn.ConnectionError)
        Else
          Dim mCommand As New SqlClient.SqlCommand With {.Connection = mConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSInterest), .CommandText = mResult.ProcName}
          mCommand.Parameters.AddRange(mParameters.ToArray)
          mCommand.ExecuteNonQuery()
          ' A DBNull output becomes an exception, which the generic catch below records in the
          ' result.
          If mCommand.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
          mResult.ReturnValue = DirectCast(mCommand.Parameters("@TaxReturnID").Value, Integer?)
          ' Outside the web host, the save is also recorded through DBWebCacheExpiry, keyed by
          ' this procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSInterest)
          End If
          mResult.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, Nothing, Nothing, False)
        End If
      Catch ex As SqlClient.SqlException
        mResult.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, Nothing, ex, False)
      Catch ex As Exception
        mResult.Finalise(mWebUserName, mExecutionMilliseconds, Nothing, ex, Nothing, False)
      Finally
        ' Cache expiry runs whether or not the save succeeded.
        CacheExpiry.ExpireSaveRelatedCache()
        ' The change log is written only after a successful save with detected changes. The new
        ' row is re-read after the expiry call to get TAXRETURNFULLNAME for the entry.
        If mHasChangeLog AndAlso mResult.Success AndAlso cl.HasChanges Then
          Dim mNewData As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSInterest.Get(mResult.ReturnValue, WebUID)
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(mIsInsert, 2, 1), cl.ChangeText, mResult.ReturnValue, GeneralHelpers.SafeRows(mNewData.Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_NonUSInterest.Fields.TAXRETURNFULLNAME), mOldClientID, mOldClientName, Constants.Enums.DBChangeLogKey.TaxReturn_NonUSInterest, WebUID, Nothing, Nothing)
        End If
        If mConn IsNot Nothing Then
          mConn.CloseConn()
        End If
        mConn.Dispose()
      End Try
      ' Returned whether the save succeeded or failed, so callers must check Success.
      Return mResult
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
End Class
End Namespace
