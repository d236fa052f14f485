' Reads and saves the state filing identity record of a tax return (filer and spouse ID type,
' number, issuing state and dates) through two stored procedures. Get serves reads from an
' in-memory BlockingCollection of CacheItem objects. It drops expired entries and reuses one whose
' TaxReturnID matches exactly; otherwise it queries the database and caches the new result. Save
' checks the user, role and client row security, takes a before-snapshot through Get when a change
' log is kept, and runs the save procedure. It then expires related cache and writes the change
' log entry. Both methods update RENNONOR.LastActivityDateTime and wrap their work in the optional
' hourglass callbacks.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_StateFilingIdentity

  Public Class API

    ''' <summary>
    ''' Server, database, user name and password passed to Connection.OpenConn for every query and
    ''' save; set once by the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared result cache for this silo. Items are added only after MasterData is filled, and each
    ''' Get call removes expired ones. BlockingCollection lets concurrent Get calls take and add
    ''' items at the same time.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturn_StateFilingIdentity"

    ''' <summary>
    ''' Indexer that reports whether exactly one cached item has the given CacheItemID. Get sets
    ''' that id from Date.Now.Ticks when it stores a fresh result.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id as long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the record for TaxReturnID, from cache when possible. Under row security a call
    ''' without WebUID gets an unfilled item and no query runs. With WebUID the user must load
    ''' through DBUser_DALSecurity, and a failed load is returned as the item's error.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
      ' The request item. A cache hit replaces newCacheItem, but the With block keeps pointing at
      ' this original instance, because VB evaluates a With target once.
      Dim newCacheItem As New CacheItem(TaxReturnID)
      With newCacheItem
        .ProcName = "usp_GetTaxReturn_StateFilingIdentity"
        .RootName = "TaxReturn_StateFilingIdentity"
        .RootDisplayName = "TDO"
        Dim userRowSecurityCompositeUserName As String = Nothing

        ' Every call stamps the activity time, including calls that return early.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
          ' Row security needs a known user: an anonymous call finalises and returns the empty
          ' request item without reading the cache or the database.
          If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

            .Finalise(Nothing, , , , , True)
            Return newCacheItem

          Else

            If WebUID.HasValue Then
              Dim cacheItemCurrentUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
              If Not cacheItemCurrentUser.Success Then
                .Finalise(userRowSecurityCompositeUserName, , cacheItemCurrentUser.ExtendedErrorMessage, , , False)
                Return newCacheItem
              End If
              ' The composite user name from the first row is passed to every later Finalise call.
              userRowSecurityCompositeUserName = cacheItemCurrentUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'cleanup old cache
            For n = 1 To CacheItemList.Count
              ' Takes Count items one at a time and puts back only those whose expiry is still in
              ' the future. With the FIFO queue that BlockingCollection uses by default, each item
              ' is visited once. For example, three items with one expired leave two.
              Dim taken As CacheItem = Nothing
              If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'is the item already in cache?
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
              ' The scan runs newest expiry first, so the freshest matching copy wins. Both
              ' branches accept only an exact TaxReturnID match.
              If item.IsMaxRows Then
                'dont count max rows results as being in cache unless it exactly matches the same request
                If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                  newCacheItem = item
                  Exit For
                End If
              Else
                If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                  newCacheItem = item
                  Exit For
                End If
              End If
            Next

            ' Every cached item gets MasterData before it is added, so Nothing here means there
            ' was no cache hit and the database must be queried.
            If newCacheItem.MasterData Is Nothing Then
              'Get the data from the DB
              .CacheItemID = Date.Now.Ticks
              ' Timeout, cache lifetime and row cap come from DataLayer settings keyed by the
              ' procedure enum. The CacheItemID set just above is the tick count that CacheExists
              ' looks up.
              .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_StateFilingIdentity)
              .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_StateFilingIdentity)
              .MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_StateFilingIdentity)

              Dim sqlConn As New Connection
              Dim sqlComm As SqlClient.SqlCommand
              Dim sqlAdapt As New SqlClient.SqlDataAdapter
              Dim dt As New DataTable
              ' The start ticks are passed to Finalise together with the outcome.
              Dim start As Long = Date.Now.Ticks

              .Parameters = .SQLParameters

              Try
                ' The hourglass is shown only when a query actually runs; the outer Finally hides
                ' it on every exit.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' A failed open is raised as an exception, so the general catch below records
                ' ConnectionError on the item.
                If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  Throw New Exception(sqlConn.ConnectionError)
                End If

                sqlComm = New SqlClient.SqlCommand
                With sqlComm
                  .Connection = sqlConn.Conn
                  .CommandType = CommandType.StoredProcedure
                  .CommandTimeout = newCacheItem.QueryTimeout
                  .CommandText = newCacheItem.ProcName
                  ' The command uses the item's SQLParameters, the same list stored in Parameters
                  ' above.
                  .Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                End With
                sqlAdapt.SelectCommand = sqlComm
                ' BeginLoadData turns off notifications and constraint checks while Fill loads the
                ' rows.
                dt.BeginLoadData()
                sqlAdapt.Fill(dt)
                dt.EndLoadData()

                'deal with max rows
                Dim rowCount As Integer = dt.Rows.Count
                ' Rows beyond MaxRows are dropped and the item is flagged. For example, MaxRows
                ' 500 with 612 returned rows keeps the first 500 and sets IsMaxRows, which later
                ' fires HandleDALIsMaxRows.
                If rowCount > newCacheItem.MaxRows Then
                  newCacheItem.IsMaxRows = True
                  dt = dt.AsEnumerable().Take(newCacheItem.MaxRows).CopyToDataTable()
                End If

                newCacheItem.MasterData = dt

                ' The item is cached only on this success path, after MasterData is set, so a
                ' failed query leaves nothing in the cache.
                CacheItemList.Add(newCacheItem)

                newCacheItem.Finalise(userRowSecurityCompositeUserName, start)

              Catch ex As SqlClient.SqlException
                ' SqlException and other exceptions are passed in different Finalise argument
                ' positions, which keeps database errors apart from the rest.
                newCacheItem.Finalise(userRowSecurityCompositeUserName, start, , , ex)
              Catch ex As Exception
                newCacheItem.Finalise(userRowSecurityCompositeUserName, start, , ex)
              Finally
                ' The connection is closed and disposed whether or not the query succeeded.
                If sqlConn IsNot Nothing Then
                  sqlConn.CloseConn()
                End If
                sqlConn.Dispose()
                sqlAdapt.Dispose()
              End Try

              ' A failed query returns here with its error, skipping the max-rows callback and
              ' ApplyLinq.
              If Not newCacheItem.Success Then
                Return newCacheItem
              End If
            End If

          End If

          ' Fires for both fresh and cached truncated results, so the handler runs on every hit of
          ' a capped item.
          If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

          ' The caller receives whatever ApplyLinq builds from the chosen item for WebUID.
          Return newCacheItem.ApplyLinq(WebUID)

        Finally
          ' Runs on every exit, including early returns where ShowDALHourGlass was never called.
          RENNONOR.HideDALHourGlass?.Invoke()
        End Try
      End With
    End Function

    ''' <summary>
    ''' Inserts when TaxReturnID is Nothing and edits otherwise; the id of the saved row comes back
    ''' in ReturnValue. ClientID is used only for the client row security check.
    ''' </summary>
    Public Function Save(
      TaxReturnID As Integer?,
      WebUID As Integer?,
      IdentityIssuingUSStateID As Integer?,
      IdentityTypeID As Integer?,
      IdentityNo As String,
      IdentityIssueDate As Date?,
      IdentityExpiryDate As Date?,
      SpouseIdentityIssuingUSStateID As Integer?,
      SpouseIdentityTypeID As Integer?,
      SpouseIdentityNo As String,
      SpouseIdentityIssueDate As Date?,
      SpouseIdentityExpiryDate As Date?,
      Optional ClientID as Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)
      Dim userRowSecurityCompositeUserName As String = Nothing

      ' isEdit is fixed from the caller's TaxReturnID before the procedure can fill it. It decides
      ' both whether a before-snapshot is taken and whether the log entry says Added or Edited.
      Dim isEdit As Boolean = TaxReturnID.HasValue
      ' The RENNONOR default, replaced by the user's own flag when WebUID is given.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' TaxReturnID is InputOutput: Nothing lets the procedure create a row and return its new
        ' id, while a value names the row to update.
        params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
        params.Add(ParameterHelper.CreateParameter("IdentityIssuingUSStateID", SqlDbType.Int, ParameterDirection.Input, IdentityIssuingUSStateID))
        params.Add(ParameterHelper.CreateParameter("IdentityTypeID", SqlDbType.Int, ParameterDirection.Input, IdentityTypeID))
        params.Add(ParameterHelper.CreateParameter("IdentityNo", SqlDbType.VarChar, ParameterDirection.Input, IdentityNo))
        params.Add(ParameterHelper.CreateParameter("IdentityIssueDate", SqlDbType.Date, ParameterDirection.Input, IdentityIssueDate))
        params.Add(ParameterHelper.CreateParameter("IdentityExpiryDate", SqlDbType.Date, ParameterDirection.Input, IdentityExpiryDate))
        params.Add(ParameterHelper.CreateParameter("SpouseIdentityIssuingUSStateID", SqlDbType.Int, ParameterDirection.Input, SpouseIdentityIssuingUSStateID))
        params.Add(ParameterHelper.CreateParameter("SpouseIdentityTypeID", SqlDbType.Int, ParameterDirection.Input, SpouseIdentityTypeID))
        params.Add(ParameterHelper.CreateParameter("SpouseIdentityNo", SqlDbType.VarChar, ParameterDirection.Input, SpouseIdentityNo))
        params.Add(ParameterHelper.CreateParameter("SpouseIdentityIssueDate", SqlDbType.Date, ParameterDirection.Input, SpouseIdentityIssueDate))
        params.Add(ParameterHelper.CreateParameter("SpouseIdentityExpiryDate", SqlDbType.Date, ParameterDirection.Input, SpouseIdentityExpiryDate))

        Dim procResult As New ProcResult
        With procResult
          .ProcName = "usp_SaveTaxReturn_StateFilingIdentity"
          .RootName = "TaxReturn_StateFilingIdentity"
          .Parameters = params
          .ProcType = Enums.ProcType.SAVE
        End With

        ' Same anonymous-call rule as Get. Nothing is saved, and the finalised result is returned
        ' at the end without any query.
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

          procResult.Finalise(Nothing, , , , , True)

        Else

          If WebUID.HasValue Then
            Dim cacheItemCurrentUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not cacheItemCurrentUser.Success Then
              procResult.Finalise(userRowSecurityCompositeUserName, , cacheItemCurrentUser.ExtendedErrorMessage, , , False)
              Return procResult
            End If
            userRowSecurityCompositeUserName = cacheItemCurrentUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' The user's own change log flag replaces the RENNONOR default set above.
            hasChangeLog = cacheItemCurrentUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

            ' The role check uses the module enum and the user's role id. An empty result means
            ' the role lacks full access, and the save is refused.
            Dim CacheItemUserRoleSecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(Enums.Module.TaxReturnStateFilingIdentity, cacheItemCurrentUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
            If Not CacheItemUserRoleSecurity.Success Then
              procResult.Finalise(userRowSecurityCompositeUserName, , CacheItemUserRoleSecurity.ExtendedErrorMessage, , , False)
              Return procResult
            End If
            If GeneralHelpers.IsEmpty(CacheItemUserRoleSecurity.Data) Then
              procResult.Finalise(userRowSecurityCompositeUserName, , "The current user does not have role security permission to edit this data", , , False)
              Return procResult
            End If

            ' Client row security is checked last. A failure or an empty result refuses the save
            ' before any data is read or written.
            Dim CacheItemClientRowSecurity As Framework.CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)
            If Not CacheItemClientRowSecurity.Success Then
              procResult.Finalise(userRowSecurityCompositeUserName, , CacheItemClientRowSecurity.ExtendedErrorMessage, , , False)
              Return procResult
            End If
            If GeneralHelpers.IsEmpty(CacheItemClientRowSecurity.Data) Then
              procResult.Finalise(userRowSecurityCompositeUserName, , "The current user does not have row security permission to edit this data", , , False)
              Return procResult
            End If
          End If

          ' The hourglass is shown only after all security checks pass; the outer Finally hides it
          ' in every case.
          RENNONOR.ShowDALHourGlass?.Invoke()

          Dim changeLog As New ChangeLogHelper(isEdit)

          'existing data for change log
          Dim existingData As CacheItem = Nothing
          Dim linkedRecordID As Integer? = Nothing
          Dim linkedRecordName As String = Nothing

          Dim TaxReturnID_BeforeEdit As Integer? = Nothing
          Dim IdentityIssuingUSStateID_BeforeEdit As Integer? = Nothing
          Dim IdentityTypeID_BeforeEdit As Integer? = Nothing
          Dim IdentityNo_BeforeEdit As String = Nothing
          Dim IdentityIssueDate_BeforeEdit As Date? = Nothing
          Dim IdentityExpiryDate_BeforeEdit As Date? = Nothing
          Dim SpouseIdentityIssuingUSStateID_BeforeEdit As Integer? = Nothing
          Dim SpouseIdentityTypeID_BeforeEdit As Integer? = Nothing
          Dim SpouseIdentityNo_BeforeEdit As String = Nothing
          Dim SpouseIdentityIssueDate_BeforeEdit As Date? = Nothing
          Dim SpouseIdentityExpiryDate_BeforeEdit As Date? = Nothing

          ' The before-values stay Nothing for inserts, or when no existing row is found, and the
          ' new values are compared against Nothing.
          If hasChangeLog Then
            If isEdit Then
              ' The snapshot is read through this silo's own Get via DataLayer, so it may come
              ' from the cache and passes through the same security and ApplyLinq steps.
              existingData = RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.Get(TaxReturnID, WebUID)
              If Not existingData.Success Then
                procResult.Finalise(, , existingData.ExtendedErrorMessage)
                Return procResult
              End If

              If GeneralHelpers.IsNotEmpty(existingData.Data) Then
                TaxReturnID_BeforeEdit = existingData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                IdentityIssuingUSStateID_BeforeEdit = existingData.Data.Rows(0).Field(Of Integer?)(Fields.IDENTITYISSUINGUSSTATEID)
                IdentityTypeID_BeforeEdit = existingData.Data.Rows(0).Field(Of Integer?)(Fields.IDENTITYTYPEID)
                IdentityNo_BeforeEdit = existingData.Data.Rows(0).Field(Of String)(Fields.IDENTITYNO)
                IdentityIssueDate_BeforeEdit = existingData.Data.Rows(0).Field(Of Date?)(Fields.IDENTITYISSUEDATE)
                IdentityExpiryDate_BeforeEdit = existingData.Data.Rows(0).Field(Of Date?)(Fields.IDENTITYEXPIRYDATE)
                SpouseIdentityIssuingUSStateID_BeforeEdit = existingData.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEIDENTITYISSUINGUSSTATEID)
                SpouseIdentityTypeID_BeforeEdit = existingData.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEIDENTITYTYPEID)
                SpouseIdentityNo_BeforeEdit = existingData.Data.Rows(0).Field(Of String)(Fields.SPOUSEIDENTITYNO)
                SpouseIdentityIssueDate_BeforeEdit = existingData.Data.Rows(0).Field(Of Date?)(Fields.SPOUSEIDENTITYISSUEDATE)
                SpouseIdentityExpiryDate_BeforeEdit = existingData.Data.Rows(0).Field(Of Date?)(Fields.SPOUSEIDENTITYEXPIRYDATE)
              End If
            End If

            'change log checks
            changeLog.Compare("TaxReturnID", TaxReturnID, TaxReturnID_BeforeEdit)
            ' The ids are compared, and display text is looked up for both sides so the log shows
            ' state codes. Lookups run only for ids that have a value, and the null-conditional
            ' leaves the text Nothing when no row comes back.
            changeLog.Compare("Issuing State",
                              IdentityIssuingUSStateID,
                              IdentityIssuingUSStateID_BeforeEdit,
                              If(IdentityIssuingUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(IdentityIssuingUSStateID, , WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATECODE), Nothing),
                              If(IdentityIssuingUSStateID_BeforeEdit.HasValue, RENNONOR.DataLayer.USState.Get(IdentityIssuingUSStateID_BeforeEdit, , WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATECODE), Nothing)
                              )
            ' Same pattern for the identity type, shown by its name instead of its id.
            changeLog.Compare("ID Type",
                              IdentityTypeID,
                              IdentityTypeID_BeforeEdit,
                              If(IdentityTypeID.HasValue, RENNONOR.DataLayer.IdentityType.Get(IdentityTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), Nothing),
                              If(IdentityTypeID_BeforeEdit.HasValue, RENNONOR.DataLayer.IdentityType.Get(IdentityTypeID_BeforeEdit, WebUID).Data.SafeRows(0)?.Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), Nothing)
                              )
            changeLog.Compare("ID No", IdentityNo, IdentityNo_BeforeEdit)
            ' Date fields pass True as the sixth argument, unlike the id and text fields.
            changeLog.Compare("ID Issue Date", IdentityIssueDate, IdentityIssueDate_BeforeEdit, , , True)
            changeLog.Compare("ID Expiry Date", IdentityExpiryDate, IdentityExpiryDate_BeforeEdit, , , True)

            'change log checks
            changeLog.Compare("Spouse ID Issuing State",
                              SpouseIdentityIssuingUSStateID,
                              SpouseIdentityIssuingUSStateID_BeforeEdit,
                              If(SpouseIdentityIssuingUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(SpouseIdentityIssuingUSStateID, , WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATECODE), Nothing),
                              If(SpouseIdentityIssuingUSStateID_BeforeEdit.HasValue, RENNONOR.DataLayer.USState.Get(SpouseIdentityIssuingUSStateID_BeforeEdit, , WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATECODE), Nothing)
                              )
            changeLog.Compare("Spouse ID Type",
                              SpouseIdentityTypeID,
                              SpouseIdentityTypeID_BeforeEdit,
                              If(SpouseIdentityTypeID.HasValue, RENNONOR.DataLayer.IdentityType.Get(SpouseIdentityTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), Nothing),
                              If(SpouseIdentityTypeID_BeforeEdit.HasValue, RENNONOR.DataLayer.IdentityType.Get(SpouseIdentityTypeID_BeforeEdit, WebUID).Data.SafeRows(0)?.Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), Nothing)
                              )
            changeLog.Compare("Spouse ID No", SpouseIdentityNo, SpouseIdentityNo_BeforeEdit)
            changeLog.Compare("Spouse ID Issue Date", SpouseIdentityIssueDate, SpouseIdentityIssueDate_BeforeEdit, , , True)
            changeLog.Compare("Spouse ID Expiry Date", SpouseIdentityExpiryDate, SpouseIdentityExpiryDate_BeforeEdit, , , True)
          End If

          'save to SQL
          Dim sqlConn As New Connection
          Dim sqlComm As SqlClient.SqlCommand
          Dim start As Long = Date.Now.Ticks
          Try
            ' A failed open is raised so the general catch records ConnectionError on the result.
            If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(sqlConn.ConnectionError)
            End If

            sqlComm = New SqlClient.SqlCommand
            With sqlComm
              .Connection = sqlConn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_StateFilingIdentity)
              .CommandText = procResult.ProcName
              .Parameters.AddRange(params.ToArray)
            End With
            ' The procedure is run with ExecuteNonQuery; its result comes back only through the
            ' output parameter.
            sqlComm.ExecuteNonQuery()

            ' A save that returns no id counts as a failure even if the procedure raised no error.
            ' The parameter is looked up by its @-prefixed name.
            If sqlComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

            ' ReturnValue holds the new id after an insert, or the same id after an edit, and the
            ' change log reload uses it.
            procResult.ReturnValue = sqlComm.Parameters("@TaxReturnID").Value

            ' Called only when IsWeb is false, keyed by the save procedure's enum value.
            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_StateFilingIdentity)

            procResult.Finalise(userRowSecurityCompositeUserName, start)

          Catch ex As SqlClient.SqlException
            procResult.Finalise(userRowSecurityCompositeUserName, start, , , ex)
          Catch ex As Exception
            procResult.Finalise(userRowSecurityCompositeUserName, start, , ex)
          Finally
            ' Runs in Finally, so related cache is expired whether the save succeeded or failed.
            CacheExpiry.ExpireSaveRelatedCache()

            ' A log entry is written only when the save succeeded and the comparison found
            ' differences. The saved row is reloaded to get its full name, while linkedRecordID
            ' and linkedRecordName are still Nothing here.
            If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
              Dim dataForChangeLog As CacheItem = RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.Get(procResult.ReturnValue, WebUID)
              RENNONOR.DataLayer.ChangeLog.Save(
                Nothing,
                If(isEdit, Enums.ChangeLogType.Edited, Enums.ChangeLogType.Added),
                changeLog.ChangeText,
                procResult.ReturnValue,
                dataForChangeLog.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                linkedRecordID,
                linkedRecordName,
                Enums.DBChangeLogKey.TaxReturn_StateFilingIdentity,
                WebUID)
            End If

            ' The connection is closed and disposed after the change log work, on every path.
            If sqlConn IsNot Nothing Then
              sqlConn.CloseConn()
            End If
            sqlConn.Dispose()
          End Try

        End If

        Return procResult

      Finally
        ' Runs on every exit, including refusals that returned before the hourglass was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
