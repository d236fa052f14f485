' Reads and saves the BFR answers of a tax return through stored procedures and keeps read results
' in an in-memory cache. Get first purges expired entries, then reuses the newest entry whose
' TaxReturnID matches. On a miss it runs the read procedure, trims the rows to the configured
' maximum and caches the item. Save checks the web user's role and row security, and can record a
' before/after change log. It calls the stored procedure, then expires related cache entries. Both
' methods return a result object that Finalise fills; they report errors through it instead of
' throwing.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_BFR
  Public Class API

    ''' <summary>
    ''' Shared by every Get on this instance; the blocking collection lets concurrent calls take and
    ''' re-add entries without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_BFR"

    ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one entry has the ID, so zero or duplicate entries both give
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Connection details used for every OpenConn in both methods; they are set once in the
    ''' constructor.
    ''' </summary>
    ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                    Optional TaxReturnID As Integer? = Nothing,
                    Optional WebUID As Integer? = Nothing
                  ) As CacheItem

      Dim result As New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxReturn_BFR"
      result.RootName = "TaxReturn_BFR"
      result.RootDisplayName = "TDO"

      Dim _compositeUsername As String = Nothing
      ' Stamped before any check, so even a call rejected by security counts as activity.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Under row security an anonymous call is finalised at once with its last flag set, and no
        ' cache or database access happens.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        If WebUID IsNot Nothing Then
          Dim dbWebUserResponse As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbWebUserResponse.Success Then
            result.Finalise(_compositeUsername, Nothing, dbWebUserResponse.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          ' Only the first row of the user lookup is read; the composite username is passed to
          ' every later Finalise.
          _compositeUsername = dbWebUserResponse.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' The upper bound is evaluated once, so each entry present at the start is taken once and
        ' re-added only if it has not expired. For example, with three entries and one of them
        ' expired, two remain.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' Newest expiry first, so when several entries match, the most recently loaded one wins.
        ' Without a match, result keeps its empty MasterData and falls through to the query.
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)

          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              result = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              result = item
              Exit For
            End If
          End If

        Next

        'If result.MasterData Is Nothing, then we have not yet retrieved data...
        If result.MasterData Is Nothing Then

          ' Ticks give the new entry a time-based ID; CacheExists expects IDs to be unique in the
          ' list.
          result.CacheItemID = DateTime.Now.Ticks
          ' Timeout, cache lifetime and row cap are all looked up per procedure from the data
          ' layer's settings.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_BFR)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_BFR)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_BFR)

          Dim _connection As New Framework.Connection
          Dim _command As SqlClient.SqlCommand = Nothing
          Dim _adapter As New SqlClient.SqlDataAdapter
          Dim _table As New DataTable
          Dim start = DateTime.Now.Ticks

          'Copy the procedure parameters and assign its respective source column names...
          result.Parameters = result.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke

            ' A failed open is turned into an exception so the generic catch finalises it like any
            ' other error.
            If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(_connection.ConnectionError)
            End If

            _command = New SqlClient.SqlCommand With {
                      .Connection = _connection.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = result.QueryTimeout,
                      .CommandText = result.ProcName
                    }

            ' SQLParameters is read again here, so the command gets the list this property returns
            ' now, built from the item's TaxReturnID.
            _command.Parameters.AddRange(result.SQLParameters.ToArray)
            _adapter.SelectCommand = _command
            ' BeginLoadData and EndLoadData suspend constraint and index checks while Fill loads
            ' all the rows.
            _table.BeginLoadData()
            _adapter.Fill(_table)
            _table.EndLoadData()

            ' With MaxRows 500 and 612 rows returned, the first 500 rows are kept and IsMaxRows is
            ' set so that the handler below is raised.
            If (_table.Rows.Count > result.MaxRows) Then
              result.IsMaxRows = True
              _table = _table.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If

            result.MasterData = _table

            ' Only a successful read reaches the cache; an exception skips this line, so failed
            ' reads are never reused.
            CacheItemList.Add(result)

            result.Finalise(_compositeUsername, start, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlClient.SqlException

            result.Finalise(_compositeUsername, start, Nothing, Nothing, sqlEx, False)

          Catch ex As Exception

            result.Finalise(_compositeUsername, start, Nothing, ex, Nothing, False)

          Finally

            ' Runs on success and on failure, so the connection and adapter are released even when
            ' Fill throws.
            If _connection IsNot Nothing Then _connection.CloseConn()
            _connection.Dispose()
            _adapter.Dispose()

          End Try

          ' A failed read returns its error without raising the max-rows handler or calling
          ' ApplyLinq.
          If Not result.Success Then Return result

        End If

        ' Also raised on a cache hit, because the cached item keeps its IsMaxRows flag.
        If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

        ' The caller receives what ApplyLinq returns for this WebUID, not necessarily the cached
        ' object itself.
        Return result.ApplyLinq(WebUID)

      Finally
        ' Hides the hourglass on every exit path, early returns included.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function


    Public Function Save(
                         TaxReturnID As Integer?,
                         BFRYNAnswerID As Integer?,
                         SpouseBFRYNAnswerID As Integer?,
                         WebUID As Integer?,
                         Optional ClientID As Integer? = Nothing
                       ) As DAL.Framework.ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)

      Dim _compositeUsername As String = Nothing

      ' A supplied TaxReturnID means update; with Nothing the procedure creates the record and
      ' returns its ID through the InputOutput parameter.
      Dim isUpdate As Boolean = TaxReturnID IsNot Nothing
      ' This is the global default; for web calls it is replaced by the user's own HASCHANGELOG
      ' flag.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("BFRYNAnswerID", SqlDbType.Int, ParameterDirection.Input, BFRYNAnswerID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("SpouseBFRYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseBFRYNAnswerID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim result As New DAL.Framework.ProcResult() With {
                            .ProcName = "usp_SaveTaxReturn_BFR",
                            .RootName = "TaxReturn_BFR",
                            .Parameters = params,
                            .ProcType = Constants.Enums.ProcType.SAVE
                 }

        ' Same anonymous-call rule as Get: under row security, no WebUID means the call finishes
        ' at once with its last flag set.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        'If web call we need to check user centric role security permission and row security permission...
        If WebUID IsNot Nothing Then

          Dim dbWebUserResponse As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
          If Not dbWebUserResponse.Success Then
            result.Finalise(_compositeUsername, Nothing, dbWebUserResponse.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          _compositeUsername = dbWebUserResponse.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          hasChangeLog = dbWebUserResponse.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Role check for this data area: an empty result means the user's role lacks full
          ' access, and the save is refused.
          dbWebUserResponse = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbWebUserResponse.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not dbWebUserResponse.Success Then
            result.Finalise(_compositeUsername, Nothing, dbWebUserResponse.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          If GeneralHelpers.IsEmpty(dbWebUserResponse.Data) Then
            result.Finalise(_compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

          ' Row-level check against the ClientID being saved; an empty result refuses the save
          ' before anything is written.
          dbWebUserResponse = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not dbWebUserResponse.Success Then
            result.Finalise(_compositeUsername, Nothing, dbWebUserResponse.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          If GeneralHelpers.IsEmpty(dbWebUserResponse.Data) Then
            result.Finalise(_compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

        End If

        RENNONOR.ShowDALHourGlass?.Invoke

        ' Collects field differences; its isUpdate flag matches the change type recorded later.
        Dim cl As New DAL.Helpers.ChangeLogHelper(isUpdate, False, False)

        Dim beforeState As CacheItem = Nothing
        ' These stay Nothing here and are passed unchanged to ChangeLog.Save.
        Dim TaxReturnStateID As Integer? = Nothing
        Dim LogicalState As String = Nothing
        Dim TaxReturnID_Before As Integer? = Nothing
        Dim BFRYNAnswerID_Before As Integer? = Nothing
        Dim SpouseBFRYNAnswerID_Before As Integer? = Nothing

        If hasChangeLog Then

          If isUpdate Then

            ' The before values are read through the cached Get, so the comparison uses the same
            ' data a reader would see. A failed read aborts the save.
            beforeState = RENNONOR.DataLayer.TaxReturn_BFR.[Get](TaxReturnID, WebUID)
            If Not beforeState.Success Then
              result.Finalise(Nothing, Nothing, beforeState.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            End If

            If GeneralHelpers.IsNotEmpty(beforeState.Data) Then
              TaxReturnID_Before = beforeState.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              BFRYNAnswerID_Before = beforeState.Data.Rows(0).Field(Of Integer?)(Fields.BFRYNANSWERID)
              SpouseBFRYNAnswerID_Before = beforeState.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEBFRYNANSWERID)
            End If

          End If

          cl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnID_Before, Nothing, Nothing, False)
          ' Each side is labelled with its YNAnswer name; a Nothing ID, or an ID with no matching
          ' row, gives a Nothing label.
          cl.Compare(Of Integer?)("Claimed BFR Last Year?", BFRYNAnswerID, BFRYNAnswerID_Before, If(BFRYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.[Get](False, BFRYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(BFRYNAnswerID_Before Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.[Get](False, BFRYNAnswerID_Before, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)
          cl.Compare(Of Integer?)("Spouse Claimed BFR Last Year?", SpouseBFRYNAnswerID, SpouseBFRYNAnswerID_Before, If(SpouseBFRYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.[Get](False, SpouseBFRYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(SpouseBFRYNAnswerID_Before Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.[Get](False, SpouseBFRYNAnswerID_Before, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)

        End If

        Dim conn As New DAL.Framework.Connection()
        Dim start = DateTime.Now.Ticks

        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          Dim command As New SqlClient.SqlCommand() With {
                     .Connection = conn.Conn,
                     .CommandType = CommandType.StoredProcedure,
                     .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_BFR),
                     .CommandText = result.ProcName
                   }

          command.Parameters.AddRange(params.ToArray())

          command.ExecuteNonQuery()

          ' The procedure must hand back the record ID; a DBNull is thrown and finalised as an
          ' error.
          If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnID")
          Else
            result.ReturnValue = command.Parameters("@TaxReturnID").Value
          End If

          ' Only non-web calls record a cache-expiry entry for this procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_BFR)
          End If

          result.Finalise(_compositeUsername, start, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException

          result.Finalise(_compositeUsername, start, Nothing, Nothing, sqlEx, False)

        Catch ex As Exception

          result.Finalise(_compositeUsername, start, Nothing, ex, Nothing, False)

        Finally

          ' Runs even after a failed save, so related cached data is always expired.
          CacheExpiry.ExpireSaveRelatedCache()

          If hasChangeLog AndAlso result.Success Then
            If cl.HasChanges Then
              ' The record is re-read after saving only to fetch its full name for the change-log
              ' entry. Change type 2 marks an update and 1 an insert.
              Dim afterState = RENNONOR.DataLayer.TaxReturn_BFR.[Get](result.ReturnValue, WebUID)
              RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), cl.ChangeText, result.ReturnValue, afterState.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), TaxReturnStateID, LogicalState, Constants.Enums.DBChangeLogKey.TaxReturn_BFR, WebUID, Nothing, Nothing)
            End If
          End If

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return result

      Finally
        ' Hides the hourglass on every exit path, including the early security returns that happen
        ' before it is shown.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function


  End Class
End Namespace
