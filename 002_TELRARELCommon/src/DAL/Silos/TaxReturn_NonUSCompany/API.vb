' Reads and saves one tax return's non-US company answers through stored procedures, keeping read
' results in an in-memory cache shared by this instance. Get first checks row security and
' resolves the caller's login name. It then drops expired cache entries and reuses a live entry
' for the same TaxReturnID; otherwise it queries the database and caches the rows. Save runs the
' same security checks plus role and row permission checks, and can record a change log by
' comparing the new values with a Get of the current row. After every save attempt it expires the
' related caches.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSCompany

  ''' <summary>
  ''' Holds the database credentials and the cache for one data silo; Get fills the cache and Save
  ''' invalidates it through CacheExpiry.
  ''' </summary>
  Public Class API

    ''' <summary>
    ''' Set once by the constructor and used to open a new connection for every query or save, so no
    ''' connection is held between calls.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe collection of cached query results; Get both prunes it and appends to it, and
    ''' entries are matched by TaxReturnID.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSCompany"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Default indexer: true only when exactly one cached entry carries this CacheItemID; zero or
    ''' duplicate matches both give false.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From r In CacheItemList Where r.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Returns rows for a tax return, served from cache when a live entry for the same TaxReturnID
    ''' exists. Results are filtered per caller by ApplyLinq(WebUID), so one cached entry can serve
    ''' different users.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
      ' Starts as a fresh item keyed by TaxReturnID; it is replaced below if a cached match is
      ' found, and then the database query is skipped.
      Dim cacheItem As New CacheItem(TaxReturnID)
      cacheItem.ProcName = "usp_GetTaxReturn_NonUSCompany"
      cacheItem.RootName = "TaxReturn_NonUSCompany"
      cacheItem.RootDisplayName = "TDO"

      ' Stays Nothing when no WebUID is given, so Finalise records no user in that case.
      Dim useloginname As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' When row security is on, a call without a WebUID is finalised at once with the last
        ' Finalise flag set, and the database is never touched.
        If RENNONOR.IsRowSecurity _
          AndAlso
          (Not WebUID.HasValue) Then
          cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheItem
        End If

        If WebUID.HasValue Then
          Dim securityCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not securityCacheItem.Success Then
            cacheItem.Finalise(useloginname, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheItem
          End If
          ' Takes the login name from the first row of the security lookup, so that lookup must
          ' return at least one row on success.
          useloginname = securityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Rotates the collection once over its starting count: each item is taken out and put back
        ' only if it has not expired, so expired entries are dropped. For example, with 3 entries
        ' and 1 expired, 3 takes and 2 re-adds leave 2 entries.
        For n = 1 To _CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Searches the newest expiry first, so if several live entries share a TaxReturnID, the
        ' one that expires last is reused. Both branches match on TaxReturnID alone.
        For Each thisItem In (From item1 In _CacheItemList Order By item1.ExpiryDateTime Descending)
          If thisItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(thisItem.TaxReturnID, TaxReturnID) Then
              cacheItem = thisItem
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(thisItem.TaxReturnID, TaxReturnID) Then
              cacheItem = thisItem
              Exit For
            End If
          End If
        Next

        ' A reused cache entry already has MasterData, so only a cache miss reaches the database.
        If (cacheItem.MasterData Is Nothing) Then
          ' Uses the current tick count as the cache key that the CacheExists indexer looks up.
          cacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, cache lifetime and row limit all come from per-procedure settings keyed by
          ' the same enum value.
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSCompany)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSCompany)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSCompany)

          Dim w As New Connection
          Dim sqlComm As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTiming As Long = Date.Now.Ticks

          ' Copies the SQL parameters derived from the item's key into Parameters before
          ' execution, so the stored values match what is sent.
          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open is turned into an exception, so it goes through the general Catch and
            ' is reported by Finalise rather than thrown to the caller.
            If Not w.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw (New Exception(w.ConnectionError))
            sqlComm = New SqlCommand With {.Connection = w.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            sqlComm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            da.SelectCommand = sqlComm
            ' BeginLoadData and EndLoadData suspend notifications and constraint checks while the
            ' adapter fills the table.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count

            ' Truncates oversize results; for example, MaxRows 500 with 750 rows keeps the first
            ' 500 rows and sets IsMaxRows.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If

            cacheItem.MasterData = dt
            ' Cached before Finalise, and only when the fill succeeded; an exception skips this
            ' line, so failures are never cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(useloginname, startTiming, Nothing, Nothing, Nothing, False)
          Catch e As SqlException
            ' SQL errors and other errors go to different Finalise arguments, which keeps the two
            ' kinds of failure apart in the result.
            cacheItem.Finalise(useloginname, startTiming, Nothing, Nothing, e, False)
          Catch ex As Exception
            cacheItem.Finalise(useloginname, startTiming, Nothing, ex, Nothing, False)
          Finally
            w?.CloseConn()
            w.Dispose()
            da.Dispose()
          End Try
          ' A failed query returns here, so the max-rows handler and ApplyLinq run only for usable
          ' data.
          If Not cacheItem.Success Then
            Return cacheItem
          End If
        End If
        ' The handler also fires when a cached, truncated entry is reused, not only right after
        ' the query.
        If cacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        ' ApplyLinq produces the result for this caller; the cached item itself is what stays in
        ' CacheItemList.
        Return cacheItem.ApplyLinq(WebUID)
      Finally
        ' Runs on every exit, including the early security returns that happen before the
        ' hourglass is shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Inserts when TaxReturnID is Nothing and updates otherwise, and returns the saved TaxReturnID
    ''' in ReturnValue. ClientID is used only for the row security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?,
                         NonUSCompanyYNAnswerID As Integer?,
                         NonUSCompany10PercentYNAnswerID As Integer?,
                         NonUSCompany50PercentYNAnswerID As Integer?,
                         NonUSCompanyAcquiredThisYearYNAnswerID As Integer?,
                         NonUSCompanyFamilyYNAnswerID As Integer?,
                         NonUSCompanyFamilyPercentID As Integer?,
                         NonUSCompanyFamilyAcquiredThisYearYNAnswerID As Integer?,
                         NonUSCompanyQuestionnaireYNAnswerID As Integer?,
                         NonUSCompanyNotes As String,
                         WebUID As Integer?,
                         Optional ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlParameter)
      Dim p As ProcResult
      Dim useloginname As String = Nothing
      ' Decided from the input before the call, because TaxReturnID is an InputOutput parameter
      ' and gets overwritten by the procedure.
      Dim isInsert As Boolean = Not TaxReturnID.HasValue
      ' The global default, which a known WebUID replaces below with the user's own setting.
      Dim isChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' InputOutput, so the procedure can return the new key on insert; it is read back after
        ' execution as @TaxReturnID.
        params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompany10PercentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompany10PercentYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompany50PercentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompany50PercentYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyAcquiredThisYearYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyAcquiredThisYearYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyFamilyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyFamilyYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyFamilyPercentID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyFamilyPercentID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyFamilyAcquiredThisYearYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyFamilyAcquiredThisYearYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyQuestionnaireYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSCompanyQuestionnaireYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSCompanyNotes", SqlDbType.VarChar, ParameterDirection.Input, NonUSCompanyNotes))
        params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' The ProcResult is built before the security checks so that every early return can report
        ' through Finalise.
        p = New ProcResult With {.ProcName = "usp_SaveTaxReturn_NonUSCompany", .RootName = "TaxReturn_NonUSCompany", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

        If RENNONOR.IsRowSecurity _
          AndAlso
          (Not WebUID.HasValue) Then
          p.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return p
        End If

        If WebUID.HasValue Then
          Dim securityCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not securityCacheItem.Success Then
            p.Finalise(useloginname, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return p
          End If
          useloginname = securityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' Change logging follows the user's own setting once a WebUID is given, overriding the
          ' RENNONOR default.
          isChangeLog = securityCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' A permission check on the user's role; an empty result means no edit rights, which is
          ' a refusal rather than an error.
          Dim securityRoleCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not securityRoleCacheItem.Success Then
            p.Finalise(useloginname, Nothing, securityRoleCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return p
          End If
          If GeneralHelpers.IsEmpty(securityRoleCacheItem.Data) Then
            p.Finalise(useloginname, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return p
          End If

          ' Row-level check for the client; ClientID is passed on as given, including Nothing when
          ' the caller omits it.
          securityRoleCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not securityRoleCacheItem.Success Then
            p.Finalise(useloginname, Nothing, securityRoleCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return p
          End If
          If GeneralHelpers.IsEmpty(securityRoleCacheItem.Data) Then
            p.Finalise(useloginname, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return p
          End If
        End If

        ' Shown only after all security checks pass; the outer Finally hides it on every path.
        RENNONOR.ShowDALHourGlass?.Invoke()

        ' The flag tells the helper whether this is an update, so it can describe changes against
        ' existing values.
        Dim changeLogHelper As New ChangeLogHelper(Not isInsert)
        Dim cacheItem As CacheItem = Nothing
        Dim parentID As Integer? = Nothing
        Dim parentName As String = Nothing
        ' Stay Nothing on an insert or when the current row is empty, so every supplied value then
        ' counts as a change.
        Dim orig_TaxReturnID As Integer? = Nothing
        Dim orig_NonUSCompanyYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompany10PercentYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompany50PercentYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompanyAcquiredThisYearYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompanyFamilyYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompanyFamilyPercentID As Integer? = Nothing
        Dim orig_NonUSCompanyFamilyAcquiredThisYearYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompanyQuestionnaireYNAnswerID As Integer? = Nothing
        Dim orig_NonUSCompanyNotes As String = Nothing
        If isChangeLog Then
          If (Not isInsert) Then
            ' Reads the current row through Get, so the "before" values may come from cache rather
            ' than a fresh query.
            cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSCompany.Get(TaxReturnID, WebUID)
            If Not cacheItem.Success Then
              p.Finalise(Nothing, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
              Return p
            End If
            If GeneralHelpers.IsNotEmpty(cacheItem.Data) Then
              orig_TaxReturnID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.TAXRETURNID)
              orig_NonUSCompanyYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYYNANSWERID)
              orig_NonUSCompany10PercentYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANY10PERCENTYNANSWERID)
              orig_NonUSCompany50PercentYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANY50PERCENTYNANSWERID)
              orig_NonUSCompanyAcquiredThisYearYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYACQUIREDTHISYEARYNANSWERID)
              orig_NonUSCompanyFamilyYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYYNANSWERID)
              orig_NonUSCompanyFamilyPercentID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYPERCENTID)
              orig_NonUSCompanyFamilyAcquiredThisYearYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID)
              orig_NonUSCompanyQuestionnaireYNAnswerID = cacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYQUESTIONNAIREYNANSWERID)
              orig_NonUSCompanyNotes = cacheItem.Data.Rows(0).Field(Of String)(TaxReturn_NonUSCompany.Fields.NONUSCOMPANYNOTES)
            End If
          End If
          changeLogHelper.Compare("TaxReturnID", TaxReturnID, orig_TaxReturnID)
          ' Each answer ID is compared as an ID, but the logged text uses the looked-up display
          ' names for the new and old values; SafeRows(0)?. yields Nothing when the lookup finds
          ' no row.
          changeLogHelper.Compare("Non-US Company Owner?", NonUSCompanyYNAnswerID, orig_NonUSCompanyYNAnswerID, If(NonUSCompanyYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompanyYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompanyYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompanyYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Company Ownership >10%?", NonUSCompany10PercentYNAnswerID, orig_NonUSCompany10PercentYNAnswerID, If(NonUSCompany10PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompany10PercentYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompany10PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompany10PercentYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Company Ownership >50%?", NonUSCompany50PercentYNAnswerID, orig_NonUSCompany50PercentYNAnswerID, If(NonUSCompany50PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompany50PercentYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompany50PercentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompany50PercentYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Acquired This Year?", NonUSCompanyAcquiredThisYearYNAnswerID, orig_NonUSCompanyAcquiredThisYearYNAnswerID, If(NonUSCompanyAcquiredThisYearYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompanyAcquiredThisYearYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompanyAcquiredThisYearYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompanyAcquiredThisYearYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Family Company Ownership >10%?", NonUSCompanyFamilyYNAnswerID, orig_NonUSCompanyFamilyYNAnswerID, If(NonUSCompanyFamilyYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompanyFamilyYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompanyFamilyYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompanyFamilyYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          ' Uses the percentage lookup's name field instead of the yes/no lookup used by the other
          ' questions.
          changeLogHelper.Compare("Family Company Ownership Percentage", NonUSCompanyFamilyPercentID, orig_NonUSCompanyFamilyPercentID, If(NonUSCompanyFamilyPercentID.HasValue, RENNONOR.DataLayer.CompanyFamilyPercent.Get(NonUSCompanyFamilyPercentID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.CompanyFamilyPercent.Fields.PERCENTNAME), Nothing), If(orig_NonUSCompanyFamilyPercentID.HasValue, RENNONOR.DataLayer.CompanyFamilyPercent.Get(orig_NonUSCompanyFamilyPercentID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.CompanyFamilyPercent.Fields.PERCENTNAME), Nothing))
          changeLogHelper.Compare("Family Acquired This Year?", NonUSCompanyFamilyAcquiredThisYearYNAnswerID, orig_NonUSCompanyFamilyAcquiredThisYearYNAnswerID, If(NonUSCompanyFamilyAcquiredThisYearYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompanyFamilyAcquiredThisYearYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompanyFamilyAcquiredThisYearYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompanyFamilyAcquiredThisYearYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Company Questionnaire?", NonUSCompanyQuestionnaireYNAnswerID, orig_NonUSCompanyQuestionnaireYNAnswerID, If(NonUSCompanyQuestionnaireYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, NonUSCompanyQuestionnaireYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(orig_NonUSCompanyQuestionnaireYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(, orig_NonUSCompanyQuestionnaireYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
          changeLogHelper.Compare("Notes", NonUSCompanyNotes, orig_NonUSCompanyNotes)
        End If

        Dim w As New Connection
        Dim startTiming As Long = Date.Now.Ticks

        Try
          If Not w.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw (New Exception(w.ConnectionError))

          Dim sqlComm As New SqlCommand With {.Connection = w.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSCompany), .CommandText = p.ProcName}
          sqlComm.Parameters.AddRange(params.ToArray)
          ' A failure here, or a missing output key, is caught below and recorded in p instead of
          ' being thrown.
          sqlComm.ExecuteNonQuery()
          ' Without a returned key, the saved row can't be reported or reloaded for the change
          ' log, so the save is treated as failed.
          If sqlComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw (New Exception("No value was returned for TaxReturnID"))
          End If
          p.ReturnValue = DirectCast(sqlComm.Parameters("@TaxReturnID").Value, Integer?)
          ' Outside the web host, the save also records a cache expiry entry for this procedure.
          If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSCompany)

          p.Finalise(useloginname, startTiming, Nothing, Nothing, Nothing, False)
        Catch e As SqlException
          p.Finalise(useloginname, startTiming, Nothing, Nothing, e, False)
        Catch ex As Exception
          p.Finalise(useloginname, startTiming, Nothing, ex, Nothing, False)
        Finally
          ' Runs even when the save failed, so related caches are cleared either way.
          CacheExpiry.ExpireSaveRelatedCache()
          ' The change log is written only for a successful save that actually changed something.
          If isChangeLog _
            AndAlso
            p.Success _
            AndAlso
            changeLogHelper.HasChanges Then
            ' Reloads by the returned key, which also covers inserts, to get the full display name
            ' stored with the log entry.
            Dim cacheItemReload As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSCompany.Get(p.ReturnValue, WebUID)
            ' The action code is 1 for an insert and 2 for an update; parentID and parentName are
            ' still Nothing here.
            RENNONOR.DataLayer.ChangeLog.Save(, If(isInsert, 1, 2), changeLogHelper.ChangeText, p.ReturnValue, cacheItemReload.Data.SafeRows(0)?.Field(Of String)(TaxReturn_NonUSCompany.Fields.TAXRETURNFULLNAME), parentID, parentName, Constants.Enums.DBChangeLogKey.TaxReturn_NonUSCompany, WebUID)
          End If
          w?.CloseConn()
          w.Dispose()
        End Try
        Return p
      Finally
        ' Hides the hourglass on every exit path, including the security refusals before it was
        ' shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

End Namespace
