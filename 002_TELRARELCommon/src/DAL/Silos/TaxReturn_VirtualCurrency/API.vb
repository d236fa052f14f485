' Reads and saves one tax return's virtual-currency record through stored procedures, and keeps
' read results in an in-memory cache whose entries expire. Get checks the caller, drops expired
' entries, and returns a matching cached item if there is one; otherwise it runs the read
' procedure, trims the rows to a maximum, and caches the result. Save checks the caller's user,
' role and row permissions, and compares the new values with those currently stored. It then runs
' the save procedure, expires related cache and writes a change log. Both methods share the stored
' database credentials and the cache list, and both hide the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos.ChangeLog
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity
Imports TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess
Imports TELRAREL.Common.DAL.Silos.YNAnswer
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_VirtualCurrency

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' A BlockingCollection, so items can be taken and re-added while expired entries are purged in
  ''' Get.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_VirtualCurrency"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Returns True only when exactly one cached item has this ID, so duplicate IDs make it
      ' return False.
      Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim Result As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxReturn_VirtualCurrency",
            .RootName = "TaxReturn_VirtualCurrency",
            .RootDisplayName = "TDO"
        }
    Dim CompositeUsername As String = Nothing
    ' Stamped before any check, so even rejected calls count as activity.
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' With row security on, an anonymous read returns a result finalised with the last flag set
      ' and never reaches the cache or the database.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return Result
      End If

      If WebUID.HasValue Then
        Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

        If Not userResult.Success Then
          Result.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return Result
        End If

        ' Only the first row of the user lookup is used for the name passed to Finalise.
        CompositeUsername = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      'get rid of any expired cache
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        ' Each item is taken once, up to the count read at loop start, and put back only if it has
        ' not expired. For example, with three items where one expired a minute ago, two remain
        ' afterwards.
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'retrieve the cache
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(c As CacheItem) c.ExpiryDateTime)
        'TaxReturnID
        If item.IsMaxRows Then
          ' Sorted by latest expiry first, so the newest matching entry wins. Both branches match
          ' on TaxReturnID alone through ExactMatch.
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            Result = item
            Exit For
          End If
        Else
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            Result = item
            Exit For
          End If
        End If
      Next

      ' A cache hit replaces Result with an item whose MasterData is filled, so this block runs
      ' only on a miss.
      If Result.MasterData Is Nothing Then
        ' The current tick count becomes the cache key that CacheExists looks up.
        Result.CacheItemID = Date.Now.Ticks
        Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_VirtualCurrency)
        Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_VirtualCurrency)
        Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_VirtualCurrency)

        Dim Conn As New Connection
        Dim Comm As SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DT As New DataTable
        Dim SignInTicks As Long = Date.Now.Ticks

        ' Parameters are built from the CacheItem itself, which was constructed with TaxReturnID.
        Result.Parameters = Result.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open is turned into an exception so the catch blocks below finalise the
          ' result with the connection error.
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Conn.ConnectionError)
          End If

          Comm = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Result.QueryTimeout,
                        .CommandText = Result.ProcName
                    }

          Comm.Parameters.AddRange(Result.SQLParameters.ToArray)
          DA.SelectCommand = Comm

          DT.BeginLoadData()
          DA.Fill(DT)
          DT.EndLoadData()

          'check for maxrows, and reduce the returned dataset if it exceeds maxrows
          Dim RowCount As Integer = DT.Rows.Count

          ' For example, with MaxRows 500 and 730 rows returned, IsMaxRows is set and only the
          ' first 500 rows are kept.
          If RowCount > Result.MaxRows Then
            Result.IsMaxRows = True
            DT = DT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
          End If

          Result.MasterData = DT

          ' Cached before Finalise, and only after a successful fill; failed queries never enter
          ' the cache.
          CacheItemList.Add(Result)

          Result.Finalise(CompositeUsername, SignInTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          ' SQL errors and other errors go to different Finalise arguments, so callers can tell
          ' them apart.
          Result.Finalise(CompositeUsername, SignInTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(CompositeUsername, SignInTicks, Nothing, ex, Nothing, False)
        Finally
          If Conn IsNot Nothing Then
            Conn.CloseConn()
          End If

          ' Dispose follows CloseConn unconditionally; Conn is always assigned at declaration.
          Conn.Dispose()
          DA.Dispose()
        End Try

        ' A failed query returns without raising the max-rows handler or applying ApplyLinq.
        If Not Result.Success Then
          Return Result
        End If
      End If

      ' Raised for cached and fresh results alike, since IsMaxRows is stored on the cached item.
      If Result.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(Result)
      End If

      ' The caller gets what ApplyLinq returns for this WebUID, not the cached item itself.
      Return Result.ApplyLinq(WebUID)
    Finally
      ' Runs on every exit path, including the early security returns.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Public Function Save(TaxReturnID As Integer?, VirtualCurrencyNotes As String, VirtualCurrencyYNAnswerID As Integer?,
                     Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
    Dim Parameters As New List(Of SqlParameter)
    Dim Result As ProcResult
    Dim CompositeUsername As String = Nothing
    ' True whenever a TaxReturnID is supplied. That case loads the stored values for comparison
    ' and logs with change type 2; otherwise change type 1 is used.
    Dim IsNewRecord As Boolean = TaxReturnID.HasValue
    ' The global flag is the default; a WebUID lookup below replaces it with the user's own
    ' setting.
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' InputOutput, because the procedure hands back the record's ID, which becomes
      ' Result.ReturnValue.
      Parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      Parameters.Add(ParameterHelper.CreateParameter("VirtualCurrencyNotes", SqlDbType.VarChar, ParameterDirection.Input, VirtualCurrencyNotes))
      Parameters.Add(ParameterHelper.CreateParameter("VirtualCurrencyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, VirtualCurrencyYNAnswerID))
      Parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Result = New ProcResult() With {
        .ProcName = "usp_SaveTaxReturn_VirtualCurrency",
        .RootName = "TaxReturn_VirtualCurrency",
        .Parameters = Parameters,
        .ProcType = Constants.Enums.ProcType.SAVE
      }

      ' Same anonymous-call rule as Get: with row security on and no WebUID, nothing is saved.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return Result
      End If

      If WebUID.HasValue Then
        Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

        If Not userResult.Success Then
          Result.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return Result
        End If

        CompositeUsername = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        HasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        ' Role check: an empty result for this user's role means no full access, which is rejected
        ' below.
        userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

        If Not userResult.Success Then
          Result.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return Result
        End If

        If GeneralHelpers.IsEmpty(userResult.Data) Then
          Result.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return Result
        End If

        ' Row check against the given ClientID; an empty result blocks the save.
        userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

        If Not userResult.Success Then
          Result.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return Result
        End If

        If GeneralHelpers.IsEmpty(userResult.Data) Then
          Result.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return Result
        End If
      End If

      ' Shown only after all permission checks pass.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim CL As New ChangeLogHelper(IsNewRecord, False, False)
      Dim PreviousTaxReturn_VirtualCurrency As CacheItem = Nothing
      Dim ParentRecordID As Integer? = Nothing
      Dim ParentRecordName As String = Nothing
      Dim PreviousTaxReturnID As Integer? = Nothing
      Dim PreviousVirtualCurrencyNotes As String = Nothing
      Dim PreviousVirtualCurrencyYNAnswerID As Integer? = Nothing

      If HasChangeLog Then
        If IsNewRecord Then
          ' Reads through the shared data layer's Get, so the stored values may come from the
          ' cache.
          PreviousTaxReturn_VirtualCurrency = RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Get(TaxReturnID, WebUID)

          If Not PreviousTaxReturn_VirtualCurrency.Success Then
            Result.Finalise(Nothing, Nothing, PreviousTaxReturn_VirtualCurrency.ExtendedErrorMessage, Nothing, Nothing, False)
            Return Result
          End If

          ' When no row exists, the previous values stay Nothing and every supplied field counts
          ' as changed.
          If GeneralHelpers.IsNotEmpty(PreviousTaxReturn_VirtualCurrency.Data) Then
            PreviousTaxReturnID = PreviousTaxReturn_VirtualCurrency.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            PreviousVirtualCurrencyNotes = PreviousTaxReturn_VirtualCurrency.Data.Rows(0).Field(Of String)(Fields.VIRTUALCURRENCYNOTES)
            PreviousVirtualCurrencyYNAnswerID = PreviousTaxReturn_VirtualCurrency.Data.Rows(0).Field(Of Integer?)(Fields.VIRTUALCURRENCYYNANSWERID)
          End If
        End If

        CL.Compare("TaxReturnID", TaxReturnID, PreviousTaxReturnID, Nothing, Nothing, False)
        CL.Compare("Virtual Currency Notes", VirtualCurrencyNotes, PreviousVirtualCurrencyNotes, Nothing, Nothing, False)
        ' The answer IDs are compared, but their names from YNAnswer are passed so the log shows
        ' readable text.
        CL.Compare("Virtual Currency Transactions?", VirtualCurrencyYNAnswerID, PreviousVirtualCurrencyYNAnswerID,
                   If(VirtualCurrencyYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, VirtualCurrencyYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                   If(PreviousVirtualCurrencyYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, PreviousVirtualCurrencyYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                   False)
      End If

      Dim Conn As New Connection
      Dim Comm As SqlCommand
      Dim SignInTicks As Long = Date.Now.Ticks

      Try

        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(Conn.ConnectionError)
        End If

        Comm = New SqlCommand With {
                    .Connection = Conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_VirtualCurrency),
                    .CommandText = Result.ProcName
                }

        Comm.Parameters.AddRange(Parameters.ToArray)
        ' The Int parameter with InputOutput direction holds the ID after execution.
        Comm.ExecuteNonQuery()

        ' A missing ID is treated as a failure, so Finalise records an error instead of success.
        If Comm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxReturnID")
        End If

        Result.ReturnValue = Comm.Parameters("@TaxReturnID").Value

        ' Outside the web, the save is recorded against this procedure in DBWebCacheExpiry.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_VirtualCurrency)
        End If

        Result.Finalise(CompositeUsername, SignInTicks, Nothing, Nothing, Nothing, False)
      Catch ex As SqlException
        Result.Finalise(CompositeUsername, SignInTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        Result.Finalise(CompositeUsername, SignInTicks, Nothing, ex, Nothing, False)
      Finally
        ' Runs even when the save failed, so related cached reads are dropped either way.
        CacheExpiry.ExpireSaveRelatedCache()

        If HasChangeLog Then
          If Result.Success AndAlso CL.HasChanges Then
            ' Re-reads the saved record only to get its full name for the change log entry;
            ' ParentRecordID and ParentRecordName are still Nothing here.
            Dim CurrentTaxReturn_VirtualCurrency As CacheItem = RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Get(Result.ReturnValue, WebUID)
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsNewRecord, 2, 1), CL.ChangeText, Result.ReturnValue, GeneralHelpers.SafeRows(CurrentTaxReturn_VirtualCurrency.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ParentRecordID, ParentRecordName, Enums.DBChangeLogKey.TaxReturn_VirtualCurrency, WebUID, Nothing, Nothing)
          End If
        End If

        If Conn IsNot Nothing Then
          Conn.CloseConn()
        End If

        Conn.Dispose()
      End Try
    Finally
      ' Hides the hourglass on every path, including permission failures that never showed it.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

    Return Result
  End Function

End Class

End Namespace
