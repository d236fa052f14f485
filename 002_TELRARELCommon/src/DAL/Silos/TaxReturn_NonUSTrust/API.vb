' Reads and saves TaxReturn_NonUSTrust data through two stored procedures, with an in-memory cache
' in front of reads. Get checks row security and resolves the caller's composite user name. It
' then drops expired entries from the shared BlockingCollection and reuses a cached item whose
' TaxReturnID matches. Otherwise it loads from the database, capped at a configured row count, and
' returns the result of ApplyLinq for the WebUID. Save runs role and row permission checks, and
' reads current values through Get to build change text. It then executes the save procedure,
' expires related caches and writes a change-log entry.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSTrust

  ''' <summary>
  ''' API V for TaxReturn_NonUSTrust
  ''' </summary>
  Public Class API

    ''' <summary>
    ''' Set once in the constructor and used by both Get and Save to open every connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ' In memory cache
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSTrust"

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns True if a particular CacheItem is cached
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' Tests for exactly one item with the ID, so both none and more than one sharing the ID
        ' give False.
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' V specific implementation of dataTaxReturn_NonUSTrust.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                                  Optional ByVal WebUID As Integer? = Nothing) As CacheItem

      ' MasterData stays Nothing until a cache hit replaces this object or the database load fills
      ' it; the check before the query relies on that.
      Dim cacheItem As New CacheItem(TaxReturnID)

      cacheItem.ProcName = "usp_GetTaxReturn_NonUSTrust"
      cacheItem.RootName = "TaxReturn_NonUSTrust"
      cacheItem.RootDisplayName = "TDO"

      ' Each call records activity time, including calls that end early.
      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' With row security on, a missing WebUID ends the call at once, flagged as a row-security
        ' issue, before any cache or database work; the outer Finally still invokes
        ' HideDALHourGlass.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' always pass WebUID from presentation layers to datalayer methods
          cacheItem.Finalise(ProcResult:=Nothing,
                               ExecutionMS:=Nothing,
                               ErrorMessage:=Nothing,
                               RowSecurityIssue:=True)
          Return cacheItem
        End If

        Dim CompositeUserName As String = Nothing

        If WebUID IsNot Nothing Then
          ' The composite user name found here is passed as ProcResult to every later Finalise,
          ' whether the call succeeds or fails.
          Dim DBUserCI As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not DBUserCI.Success Then
            cacheItem.Finalise(ProcResult:=CompositeUserName,
                               ExecutionMS:=Nothing,
                               ErrorMessage:=DBUserCI.ExtendedErrorMessage) ' exception is thrown if you pass an empty ErrorMessage
            Return cacheItem
          End If

          ' Reads the first row, so a successful lookup is expected to return at least one.
          CompositeUserName = DBUserCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        '
        ' remove expired caches
        '
        For n = 1 To CacheItemList.Count
          ' Each item is taken out once and put back only if it has not expired. The loop bound is
          ' read once at the start, so it makes as many takes as there were items then.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        '
        ' get from cache if exists
        '
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' Items are visited latest expiry first, and both branches accept only an exact
          ' TaxReturnID match. The result is therefore the most recently cached match, whether or
          ' not that item was truncated.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              cacheItem = item
              Exit For
            Else
              ' check next item in the collection for a matching cache
              Continue For
            End If
          End If

          ' if we get here the max rows condition is not a factor

          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            cacheItem = item
            Exit For
          End If
        Next

        ' No cache hit: the item gets a tick-based ID and takes its timeout, expiry and row cap
        ' from the ADG.TaxReturn_NonUSTrust settings.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ADG.TaxReturn_NonUSTrust)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ADG.TaxReturn_NonUSTrust)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(ADG.TaxReturn_NonUSTrust)

          Dim conn As New Framework.Connection,
              cmd As SqlCommand,
              da As New SqlDataAdapter,
              dt = New DataTable,
              StopWatch As Long = Date.Now.Ticks

          ' SQLParameters builds a new list on each read. The list kept in Parameters and the one
          ' added to the command therefore hold different SqlParameter objects, which matters
          ' because a parameter can belong to only one command's collection.
          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            ' The hourglass is shown only on the database path; the outer Finally hides it.
            RENNONOR.ShowDALHourGlass?.Invoke()

            '
            ' connection
            '
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' A failed open becomes an exception, caught below and recorded as an application
              ' error.
              Throw New Exception(conn.ConnectionError)
            End If

            '
            ' command
            '
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName}

            '
            ' parameters
            '
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            da.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill loads
            ' rows; EndLoadData turns them back on.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()


            ' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the first 500.
            ' If MaxRows were 0 while rows came back, Take yields nothing and CopyToDataTable
            ' throws, which is caught as an application error.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True

              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If

            ' The item joins the cache only after a successful fill, so failed loads are never
            ' cached.
            cacheItem.MasterData = dt

            ' add to the cache and flag that the data has originated from the database
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(ProcResult:=CompositeUserName,
                               ExecutionMS:=StopWatch,
                               ErrorMessage:=Nothing,
                               Exception:=Nothing,
                               SqlException:=Nothing,
                               RowSecurityIssue:=False)
          Catch sqlex As SqlException
            ' database errors
            cacheItem.Finalise(ProcResult:=CompositeUserName,
                               ExecutionMS:=StopWatch,
                               ErrorMessage:=Nothing,
                               Exception:=Nothing,
                               SqlException:=sqlex,
                               RowSecurityIssue:=False)
          Catch ex As Exception
            ' application error
            cacheItem.Finalise(ProcResult:=CompositeUserName,
                               ExecutionMS:=StopWatch,
                               ErrorMessage:=Nothing,
                               Exception:=ex,
                               SqlException:=Nothing,
                               RowSecurityIssue:=False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed load returns the item unfiltered, carrying its error details from Finalise.
          If Not cacheItem.Success Then Return cacheItem
        End If

        ' Fires for truncated items whether they came fresh from the database or from the cache.
        If cacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        ' The caller receives what ApplyLinq produces for this WebUID, not the cached object
        ' itself.
        Return cacheItem.ApplyLinq(WebUID)
      Finally
        ' Runs on every exit path, including the early row-security return.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' V specific implementation of dataTaxReturn_NonUSTrust.
    ''' </summary>
    Public Function Save(ByVal TaxReturnID As Integer?,
                                  ByVal NonUSTrustYNAnswerID As Integer?,
                                  ByVal NonUSTrustQuestionnaireYNAnswerID As Integer?,
                                  ByVal WebUID As Integer?,
                                  Optional ByVal ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim ParameterList As New List(Of SqlParameter),
          ProcResult As Framework.ProcResult

      ' default parameters
      Dim CompositeUserName As String = Nothing
      ' A supplied TaxReturnID marks the save as an update. This choice drives both the change-log
      ' type and how ChangeLogHelper treats the comparison.
      Dim RecordExists As Boolean = TaxReturnID.HasValue
      ' Starts from the global setting; when a WebUID is given, the user's own HASCHANGELOG flag
      ' replaces it.
      Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      ' TaxReturnID is InputOutput so the procedure can hand back the saved row's key, read after
      ' ExecuteNonQuery. ClientID is never sent to the procedure; only the row-security check uses
      ' it.
      Try
        ' parameters
        ParameterList.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        ParameterList.Add(CreateParameter("NonUSTrustYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSTrustYNAnswerID))
        ParameterList.Add(CreateParameter("NonUSTrustQuestionnaireYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSTrustQuestionnaireYNAnswerID))
        ParameterList.Add(CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' define return values
        ProcResult = New Framework.ProcResult With {
          .ProcName = "usp_SaveTaxReturn_NonUSTrust", ' get from database
          .RootName = "TaxReturn_NonUSTrust", ' matches view name in database
          .Parameters = ParameterList, ' list of parameters
          .ProcType = ProcType.SAVE
        }

        '
        ' security
        '
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' always pass WebUID from presentation layers to datalayer methods
          ProcResult.Finalise(ProcResult:=Nothing,
                              ExecutionMS:=Nothing,
                              ErrorMessage:=Nothing,
                              RowSecurityIssue:=True)

          ' Mirrors Get: with row security on, a save without a WebUID is refused before any
          ' database work.
          Return ProcResult
        End If

        If WebUID IsNot Nothing Then
          Dim CI As Framework.CacheItem

          CI = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not CI.Success Then
            ProcResult.Finalise(ProcResult:=CompositeUserName,
                                ExecutionMS:=Nothing,
                                ErrorMessage:=CI.ExtendedErrorMessage)

            Return ProcResult
          Else
            CompositeUserName = CI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' The per-user change-log flag overrides the global one from here on.
            HasChangeLog = CI.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

            '
            ' check if the current user has role security permissions to edit for this data
            '
            CI = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, CI.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

            ' A failed role lookup ends the save with its error. A successful but empty result
            ' means the user's role has no full-access entry for the area identified by the first
            ' argument, so the save is refused.
            If Not CI.Success Then
              ProcResult.Finalise(ProcResult:=CompositeUserName,
                                  ExecutionMS:=Nothing,
                                  ErrorMessage:=CI.ExtendedErrorMessage)

              Return ProcResult
            ElseIf GeneralHelpers.IsEmpty(CI.Data) Then
              ProcResult.Finalise(ProcResult:=CompositeUserName,
                                  ExecutionMS:=Nothing,
                                  ErrorMessage:="The current user does not have role security permission to edit this data")

              Return ProcResult
            End If

            '
            ' check if the current user has row security permissions to edit for this data
            '
            CI = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)

            ' Same pattern for row security, checked against the optional ClientID, with write
            ' access requested.
            If Not CI.Success Then
              ProcResult.Finalise(ProcResult:=CompositeUserName,
                                  ExecutionMS:=Nothing,
                                  ErrorMessage:=CI.ExtendedErrorMessage)

              Return ProcResult
            ElseIf GeneralHelpers.IsEmpty(CI.Data) Then
              ProcResult.Finalise(ProcResult:=CompositeUserName,
                                  ExecutionMS:=Nothing,
                                  ErrorMessage:="The current user does not have row security permission to edit this data")

              Return ProcResult
            End If
          End If
        End If

        ' Shown only after every security check has passed; the outer Finally hides it.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim lh As Helpers.ChangeLogHelper = New Helpers.ChangeLogHelper(RecordExists),
            ci_TaxReturn_NonUSTrust As CacheItem = Nothing,
            _ClientID As Integer? = Nothing,
            _TaxReturn_NonUSTrustName As String = Nothing,
            _TaxReturnID As Integer? = Nothing,
            _NonUSTrustYNAnswerID As Integer? = Nothing,
            _NonUSTrustQuestionnaireYNAnswerID As Integer? = Nothing

        ' For an existing record, the current values are read through Get before saving, so the
        ' change text can compare old with new. A new record compares against Nothing.
        If HasChangeLog Then
          If RecordExists Then
            ' This goes through the cached Get path, so the old values may come from a cached item
            ' rather than a fresh query.
            ci_TaxReturn_NonUSTrust = RENNONOR.DataLayer.TaxReturn_NonUSTrust.Get(TaxReturnID, WebUID)

            If Not ci_TaxReturn_NonUSTrust.Success Then
              ProcResult.Finalise(ProcResult:=Nothing,
                                  ExecutionMS:=Nothing,
                                  ErrorMessage:=ci_TaxReturn_NonUSTrust.ExtendedErrorMessage)

              Return ProcResult
            ElseIf GeneralHelpers.IsNotEmpty(ci_TaxReturn_NonUSTrust.Data) Then
              ' Only the first row is used as the stored state.
              With ci_TaxReturn_NonUSTrust.Data.Rows(0)
                ' type 2, get most values from database
                _TaxReturnID = .Field(Of Integer?)(Fields.TAXRETURNID)
                _NonUSTrustYNAnswerID = .Field(Of Integer?)(Fields.NONUSTRUSTYNANSWERID)
                _NonUSTrustQuestionnaireYNAnswerID = .Field(Of Integer?)(Fields.NONUSTRUSTQUESTIONNAIREYNANSWERID)
              End With
            End If
          End If

          ' type 1,2,3
          lh.Compare("TaxReturnID", TaxReturnID, _TaxReturnID)
          ' Besides the IDs, each side passes its YNAnswer display name, looked up only when that
          ' ID is not Nothing. SafeRows with ?. gives Nothing when the lookup returns no row. For
          ' example, a change from answer 2 to answer 1 is logged with both names.
          lh.Compare("Non-US Trust Owner/Beneficiary?", NonUSTrustYNAnswerID, _NonUSTrustYNAnswerID, If(NonUSTrustYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSTrustYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_NonUSTrustYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _NonUSTrustYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)))
          ' Same comparison, for the questionnaire answer.
          lh.Compare("Company Questionnaire?", NonUSTrustQuestionnaireYNAnswerID, _NonUSTrustQuestionnaireYNAnswerID, If(NonUSTrustQuestionnaireYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSTrustQuestionnaireYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_NonUSTrustQuestionnaireYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _NonUSTrustQuestionnaireYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)))
        End If

        Dim conn As New Framework.Connection,
            cmd As SqlCommand,
            StopWatch As Long = Date.Now.Ticks

        Try
          ' A connection failure is thrown and recorded by the general catch below.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ADG.TaxReturn_NonUSTrust),
            .CommandText = ProcResult.ProcName}

          cmd.Parameters.AddRange(ParameterList.ToArray)
          cmd.ExecuteNonQuery()

          ' A DBNull key means the procedure saved nothing identifiable. The save is then failed
          ' through the general catch, and the Finally writes no change log because Success is
          ' false.
          If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnID")
          Else
            ProcResult.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)
          End If

          ' DBWebCacheExpiry.Save is called for this ADG area only when not running as web.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(ADG.TaxReturn_NonUSTrust)
          End If

          ProcResult.Finalise(ProcResult:=CompositeUserName,
                              ExecutionMS:=StopWatch,
                              ErrorMessage:=Nothing,
                              Exception:=Nothing,
                              SqlException:=Nothing)
        Catch sqlex As SqlException
          ' Catches SQL errors, including those raised in triggers.
          ProcResult.Finalise(ProcResult:=CompositeUserName,
                              ExecutionMS:=StopWatch,
                              ErrorMessage:=Nothing,
                              Exception:=Nothing,
                              SqlException:=sqlex) ' here to catch SQL errors e.g. can be in a trigger
        Catch ex As Exception
          ProcResult.Finalise(ProcResult:=CompositeUserName,
                              ExecutionMS:=StopWatch,
                              ErrorMessage:=Nothing,
                              Exception:=ex,
                              SqlException:=Nothing)
        Finally
          ' Related caches are expired whether the save succeeded or failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' A change log is written only when logging is on, the save succeeded and the comparison
          ' found differences. The record is re-read with the returned key to get
          ' TAXRETURNFULLNAME for ItemName, and RecordExists picks the update or new-record type.
          If HasChangeLog AndAlso ProcResult.Success AndAlso lh.HasChanges Then
            Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSTrust.Get(TaxReturnID:=ProcResult.ReturnValue,
                                                                          WebUID:=WebUID)

            RENNONOR.DataLayer.ChangeLog.Save(ChangeLogID:=Nothing,
                                          ChangeLogTypeID:=If(RecordExists, ChangeLogType.UpdateRecord, ChangeLogType.NewRecord),
                                          ChangeText:=lh.ChangeText,
                                          ItemID:=ProcResult.ReturnValue,
                                          ItemName:=GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                          ParentItemID:=_ClientID,
                                          ParentItemName:=_TaxReturn_NonUSTrustName,
                                          ProcRootID:=Constants.Enums.DBChangeLogKey.TaxReturn_NonUSTrust,
                                          WebUID:=WebUID,
                                          FileRefID:=Nothing)
          End If


          ' The connection is closed and disposed on every path, after the change-log work.
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        ' The caller checks Success and ReturnValue on this result to learn the outcome and the
        ' saved key.
        Return ProcResult
      Finally
        ' Hides the hourglass on every exit, including the early security returns made before it
        ' was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class ' API

End Namespace
