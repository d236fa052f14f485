' Reads, saves and deletes tax state filing rows through stored procedures, and keeps read results
' in an in-memory cache held by each instance. Get first applies the row-security gate, then drops
' expired cache items. It reuses a matching cached item or loads a new one from the database, and
' shapes the result for the caller through ApplyLinq. Save and Delete check the user's role and
' row permissions, capture the row's current values for the change log, run the procedure, then
' expire related cache and record what changed. Every public call stamps the last activity time
' and invokes the hide-hourglass callback on exit, while the show callback fires only when
' database work is about to begin.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxStateFiling

Public Class API

    ''' <summary>
    ''' Connection details passed to OpenConn for every query and write made by this instance.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cached read results for this instance; Get prunes and searches it on each call and appends
    ''' each item it loads from the database. A BlockingCollection lets concurrent callers take and
    ''' add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxStateFiling"

    ''' <summary>
    ''' Default indexer, so api(id) asks whether an item with that cache ID is held. It is True only
    ''' when exactly one item carries the ID; zero or duplicate matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The credentials are stored as given and read again each time a connection is opened.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem for the given filing ID, which may be Nothing. It is served from cache
    ''' when an item with the same ID constraint exists, otherwise from the procedure. The caller
    ''' receives what ApplyLinq produces from that item for WebUID.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxStateFilingID As Integer? = Nothing,
                          Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        ' Built up front so the early security returns have an item to finalise; it is replaced by
        ' the cached item when the search below finds a match.
        Dim ci As New CacheItem(TaxStateFilingID)
        Dim sql As String = Nothing

        ci.ProcName = "usp_GetTaxStateFiling"
        ci.RootName = "TaxStateFiling"
        ci.RootDisplayName = "TaxStateFiling"

        ' Stamped on every call, even ones refused by the security checks below.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' If the user does not have row security permission (access) to do this 
            ' then return an empty dataset. 
            If RENNONOR.IsRowSecurity = True Then
                ' With row security on, a call without a user is not an error: it finalises and
                ' returns an item without touching the database or cache.
                If Not WebUID.HasValue Then
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ci
                End If
            End If

            If WebUID.HasValue Then

                ' Looks up the calling user; a failed lookup ends the call with that lookup's
                ' error text.
                Dim ciUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If ciUser.Success = False Then
                    ci.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                End If

                ' sql holds the user's composite name rather than query text, and is passed as the
                ' first Finalise argument on every later path.
                sql = ciUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            ' Remove expired items from the cache 
            For n = 1 To CacheItemList.Count
                ' Each pass takes one item and puts it back only if it has not expired.
                ' BlockingCollection is backed by a FIFO queue by default, so re-added items go to
                ' the back and each item counted at the start is examined once. For example, three
                ' items with one expired leave two after three passes.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Try and get a cache item that matches the same constraints for the 
            ' request that is being made (i.e. where clause, and row security). 
            For Each ciSearch In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items are sorted with the latest expiry first, so the freshest match wins. Both
                ' branches take the first item whose filing ID passes ExactMatch, whether or not
                ' that item was cut at the row limit.
                If ciSearch.IsMaxRows Then
                    If Not ciSearch.TaxStateFilingID.ExactMatch(TaxStateFilingID) Then
                        Continue For
                    Else
                        ci = ciSearch
                        Exit For
                    End If
                Else
                    If ciSearch.TaxStateFilingID.ExactMatch(TaxStateFilingID) Then
                        ci = ciSearch
                        Exit For
                    End If
                End If
            Next

            ' ci will be new (and have no data) when it is new, whereas it will 
            ' have come back with data from the above search, so if we have no 
            ' data then we need to read the data for the cache item from 
            ' the DB, if we do have data, then we can skip reading from db as 
            ' we've got the data we need from cache. 
            If ci.MasterData Is Nothing Then

                ' The clock tick count becomes the cache ID that CacheExists looks up.
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap all come from per-procedure settings keyed
                ' on usp_GetTaxStateFiling.
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxStateFiling)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxStateFiling)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxStateFiling)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim sda As New SqlDataAdapter
                Dim dt As New DataTable

                ' Start tick passed to every Finalise call in this block, on success and failure
                ' alike.
                Dim startTime As Long = Date.Now.Ticks

                ' Parameters is set from SQLParameters, and the same collection supplies the
                ' command's parameters below.
                ci.Parameters = ci.SQLParameters

                Try

                    ' Shown inside the outer Try, so the outer Finally hides it however this
                    ' method leaves.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so the catch blocks below finalise
                    ' the item with the connection error.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName
                    }

                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

                    sda.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads rows; EndLoadData restores them once all rows are in.
                    dt.BeginLoadData()
                    sda.Fill(dt)
                    dt.EndLoadData()

                    Dim actualRowCount = dt.Rows.Count

                    ' Rows over the cap are dropped and the item is flagged. For example, with
                    ' MaxRows 500 and 520 rows returned, IsMaxRows becomes True and only the first
                    ' 500 rows are kept.
                    If actualRowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                    End If

                    ci.MasterData = dt

                    ' Added to the cache only after the load succeeded; a throw before this line
                    ' leaves the cache unchanged.
                    Me.CacheItemList.Add(ci)

                    ' Finalised after being cached; since the list holds this same object, the
                    ' cached entry carries the finalised state.
                    ci.Finalise(sql, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SqlException is caught before Exception because it derives from it;
                    ' reversing the two blocks would route database errors to the general handler.
                    ' The two calls pass the exception in different argument positions.
                    ci.Finalise(sql, startTime, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    ci.Finalise(sql, startTime, Nothing, ex, Nothing, False)

                Finally

                    ' Runs after success or failure, closing the connection and disposing it along
                    ' with the data adapter.
                    conn?.CloseConn()

                    conn.Dispose()

                    sda.Dispose()

                End Try

                ' If the ci is not successful then do not continue and just return the CacheItem to the caller 
                If ci.Success = False Then
                    ' A failed load returns the item as finalised, skipping the row-limit callback
                    ' and ApplyLinq.
                    Return ci
                End If

            End If

            ' Runs for cache hits as well as fresh loads, so the callback fires each time a capped
            ' item is returned.
            If ci.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            End If

            Return ci.ApplyLinq(WebUID)

        Finally
            ' Always runs, including the early security returns that exit before the hourglass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts when TaxStateFilingID is Nothing and updates otherwise. The ID parameter is
    ''' InputOutput, so the procedure hands back the row's ID, which becomes pr.ReturnValue. The
    ''' caller checks pr.Success to see whether the checks and the write passed.
    ''' </summary>
    Public Function Save(ByVal TaxStateFilingID As Integer?,
                         ByVal TaxReturnID As Integer?,
                         ByVal TSJTypeID As Integer?,
                         ByVal USStateID As Integer?,
                         Optional ByVal WebUID As Integer? = Nothing,
                         Optional ByVal ClientID As Integer? = Nothing) As ProcResult

        Dim params As New Generic.List(Of SqlParameter)
        Dim sql As String = Nothing
        ' Decides both the change-log action type and whether current values are read before
        ' saving. For example, Save(Nothing, 10, 2, 5) is an insert and compares against empty
        ' current values.
        Dim isUpdateAction As Boolean = TaxStateFilingID.HasValue
        ' Starts from the global setting; a supplied WebUID replaces it with that user's own flag
        ' below.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Only the filing ID is InputOutput. ClientID is used for the row-security check and
            ' is not sent to the procedure.
            params.Add(ParameterHelper.CreateParameter("TaxStateFilingID", SqlDbType.Int, ParameterDirection.InputOutput, TaxStateFilingID))
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            params.Add(ParameterHelper.CreateParameter("USStateID", SqlDbType.Int, ParameterDirection.Input, USStateID))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim pr As New ProcResult With {
                    .ProcName = "usp_SaveTaxStateFiling",
                    .RootName = "TaxStateFiling",
                    .Parameters = params,
                    .ProcType = Constants.Enums.ProcType.SAVE
                }

            ' If the user does not have row security permission (access) to do this 
            ' then return a message about it. 
            If RENNONOR.IsRowSecurity = True Then
                ' Same gate as in Get: with row security on and no WebUID, the result is finalised
                ' and returned before any database work.
                If Not WebUID.HasValue Then
                    pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return pr
                End If
            End If

            If WebUID.HasValue Then

                Dim ciUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                sql = ciUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The user's own change-log flag overrides the global one for the rest of this
                ' call.
                hasChangeLog = ciUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' Role check. An empty result means the user's role lacks edit rights, and the
                ' save is refused with a message two steps below.
                ciUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ciUser.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                ' If the user does not have 'row create/update/delete' permission for the 
                ' table being worked with, then don't save the data. 
                If GeneralHelpers.IsEmpty(ciUser.Data) Then
                    pr.Finalise(sql, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

                ' Row-level check against ClientID. As with the role check, an empty result
                ' refuses the save with a message rather than an error.
                ciUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                If GeneralHelpers.IsEmpty(ciUser.Data) Then
                    pr.Finalise(sql, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

            End If

            ' Shown only once every permission check has passed; the outer Finally still hides it
            ' on the earlier returns.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Collects field-by-field differences between the new values and the row's current
            ' values for the change log.
            Dim cl As New ChangeLogHelper(isUpdateAction, False, False)

            Dim ciCurrent As CacheItem = Nothing
            Dim currentTaxReturnID As Integer? = Nothing
            Dim currentTaxReturnFullName As String = Nothing
            Dim currentTaxStateFilingID As Integer? = Nothing
            Dim currentTaxReturnID_FK As Integer? = Nothing
            Dim currentTSJTypeID As Integer? = Nothing
            Dim currentUSStateID As Integer? = Nothing

            If hasChangeLog Then

                If isUpdateAction Then

                    ' Reads the row as it stands before the write so old values can be compared.
                    ciCurrent = RENNONOR.DataLayer.TaxStateFiling.Get(TaxStateFilingID, WebUID)

                    ' A failed pre-read stops the save before anything is written.
                    If ciCurrent.Success = False Then
                        pr.Finalise(Nothing, Nothing, ciCurrent.ExtendedErrorMessage)
                        Return pr
                    End If

                    ' If the ID matches no visible row, the current values stay Nothing and every
                    ' field compares as new.
                    If GeneralHelpers.IsNotEmpty(ciCurrent.Data) Then

                        currentTaxStateFilingID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXSTATEFILINGID)
                        currentTaxReturnID_FK = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXRETURNID)
                        currentTSJTypeID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TSJTYPEID)
                        currentUSStateID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.USSTATEID)

                    End If

                End If

                cl.Compare("TaxStateFilingID", TaxStateFilingID, currentTaxStateFilingID)
                cl.Compare("TaxReturnID", TaxReturnID, currentTaxReturnID_FK)
                ' For lookup fields the IDs are compared, and the names of the new and old values
                ' are fetched for readable change text. A Nothing ID skips its lookup and passes
                ' Nothing as the name.
                cl.Compare("Filing Requirment For", TSJTypeID, currentTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing), If(currentTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(currentTSJTypeID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing))
                cl.Compare("US State", USStateID, currentUSStateID, If(USStateID.HasValue, RENNONOR.DataLayer.USState.Get(USStateID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.USState.Fields.USSTATENAME), Nothing), If(currentUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(currentUSStateID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.USState.Fields.USSTATENAME), Nothing))

            End If

            Dim conn As New Connection

            Dim startTime As Long = Date.Now.Ticks

            Try

                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxStateFiling),
                        .CommandText = pr.ProcName
                    }

                cmd.Parameters.AddRange(params.ToArray)
                ' Runs the save; the procedure's result arrives only through the output parameter.
                cmd.ExecuteNonQuery()

                ' A DBNull ID means the procedure produced no row ID. Raising an exception sends
                ' this to the general catch, so the result is finalised as failed.
                If cmd.Parameters("@TaxStateFilingID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxStateFilingID")
                Else
                    pr.ReturnValue = cmd.Parameters("@TaxStateFilingID").Value
                End If

                ' Non-web instances record the save under the procedure's key through
                ' DBWebCacheExpiry; web instances skip that step.
                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxStateFiling)
                End If

                pr.Finalise(sql, startTime)

            Catch ex As SqlException

                pr.Finalise(sql, startTime, Nothing, Nothing, ex, False)

            Catch ex As Exception

                pr.Finalise(sql, startTime, Nothing, ex, Nothing, False)

            Finally

                ' Runs whether or not the save succeeded, and before the re-read below.
                CacheExpiry.ExpireSaveRelatedCache()

                ' Written only for a successful save that changed something. The saved row is
                ' re-read by the returned ID to get its full name and tax return, so inserts log
                ' the newly issued ID.
                If hasChangeLog = True AndAlso pr.Success AndAlso cl.HasChanges Then

                    Dim ciNew = RENNONOR.DataLayer.TaxStateFiling.Get(pr.ReturnValue, WebUID)

                    ' SafeRows(0) with ?. leaves the tax return ID Nothing when the re-read
                    ' returns no row, which also skips the name lookup.
                    currentTaxReturnID = ciNew.Data.SafeRows(0)?.Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXRETURNID)
                    If currentTaxReturnID.HasValue Then currentTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(currentTaxReturnID, WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

                    RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                  If(isUpdateAction, Constants.Enums.ActionType.Update, Constants.Enums.ActionType.Insert),
                                                  cl.ChangeText,
                                                  pr.ReturnValue,
                                                  ciNew.Data.SafeRows(0)?.Field(Of String)(Silos.TaxStateFiling.Fields.TAXSTATEFILINGFULLNAME),
                                                  currentTaxReturnID,
                                                  currentTaxReturnFullName,
                                                  Constants.Enums.DBChangeLogKey.TaxStateFiling,
                                                  WebUID)
                End If

                ' Closes and disposes the connection on every path, after any change log has been
                ' written.
                conn?.CloseConn()
                conn.Dispose()

            End Try

            ' Reached on success and on handled failures alike; the caller checks pr.Success.
            Return pr

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Deletes one filing after the same role and row-security checks as Save, and logs the row's
    ''' prior values when change logging is on. Nothing is read back from the procedure.
    ''' </summary>
    Public Function Delete(ByVal TaxStateFilingID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

        Dim params As New Generic.List(Of SqlParameter)
        Dim sql As String = Nothing
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Here the ID is input only, since the delete procedure returns nothing.
            params.Add(ParameterHelper.CreateParameter("TaxStateFilingID", SqlDbType.Int, ParameterDirection.Input, TaxStateFilingID))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim pr As New ProcResult With {
                    .ProcName = "usp_DeleteTaxStateFiling",
                    .RootName = "TaxStateFiling",
                    .Parameters = params,
                    .ProcType = Constants.Enums.ProcType.DELETE
                }

            ' If the user does not have row security permission (access) to do this 
            ' then return a message about it. 
            If RENNONOR.IsRowSecurity = True Then
                If Not WebUID.HasValue Then
                    pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return pr
                End If
            End If

            If WebUID.HasValue Then

                Dim ciUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                sql = ciUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' As in Save, the user's own flag replaces the global change-log setting.
                hasChangeLog = ciUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                ciUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ciUser.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                ' If the user does not have 'row create/update/delete' permission for the 
                ' table being worked with, then don't delete the data. 
                If GeneralHelpers.IsEmpty(ciUser.Data) Then
                    pr.Finalise(sql, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

                ciUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If ciUser.Success = False Then
                    pr.Finalise(sql, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If

                If GeneralHelpers.IsEmpty(ciUser.Data) Then
                    pr.Finalise(sql, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Unlike Save, the helper is built with its second flag set. Every comparison below
            ' passes Nothing as the new value, so the change text records the values being
            ' removed.
            Dim cl As New ChangeLogHelper(False, True, False)

            Dim ciCurrent As CacheItem = Nothing
            Dim currentTaxReturnID As Integer? = Nothing
            Dim currentTaxReturnFullName As String = Nothing
            Dim currentTaxStateFilingID As Integer? = Nothing
            Dim currentTaxReturnID_FK As Integer? = Nothing
            Dim currentTSJTypeID As Integer? = Nothing
            Dim currentUSStateID As Integer? = Nothing

            If hasChangeLog Then

                ' Current values must be read before the delete, since the row is gone afterwards;
                ' a failed read stops the delete altogether.
                ciCurrent = RENNONOR.DataLayer.TaxStateFiling.Get(TaxStateFilingID, WebUID)

                If ciCurrent.Success = False Then
                    pr.Finalise(Nothing, Nothing, ciCurrent.ExtendedErrorMessage)
                    Return pr
                End If

                ' Resolved before the emptiness check, so a missing row leaves both the tax return
                ' ID and its name Nothing.
                currentTaxReturnID = ciCurrent.Data.SafeRows(0)?.Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXRETURNID)
                If currentTaxReturnID.HasValue Then currentTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(currentTaxReturnID, WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

                If GeneralHelpers.IsNotEmpty(ciCurrent.Data) Then

                    currentTaxStateFilingID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXSTATEFILINGID)
                    currentTaxReturnID_FK = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TAXRETURNID)
                    currentTSJTypeID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.TSJTYPEID)
                    currentUSStateID = ciCurrent.Data.Rows(0).Field(Of Integer?)(Silos.TaxStateFiling.Fields.USSTATEID)

                    cl.Compare("TaxStateFilingID", Nothing, currentTaxStateFilingID)
                    cl.Compare("TaxReturnID", Nothing, currentTaxReturnID_FK)
                    cl.Compare("Filing Requirment For", Nothing, currentTSJTypeID, Nothing, If(currentTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(currentTSJTypeID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), Nothing))
                    cl.Compare("US State", Nothing, currentUSStateID, Nothing, If(currentUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(currentUSStateID, , WebUID).Data.SafeRows(Nothing)?.Field(Of String)(Silos.USState.Fields.USSTATENAME), Nothing))

                End If

            End If

            Dim conn As New Connection

            Dim startTime As Long = Date.Now.Ticks

            Try

                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxStateFiling),
                        .CommandText = pr.ProcName
                    }

                cmd.Parameters.AddRange(params.ToArray)
                ' Runs the delete; unlike Save, no output value is checked.
                cmd.ExecuteNonQuery()

                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxStateFiling)
                End If

                ' Save change log record 
                If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(ciCurrent.Data) Then
                    ' Reached only when logging is on and the row existed before the delete. When
                    ' hasChangeLog is False, ciCurrent is Nothing, and AndAlso short-circuits so
                    ' its Data is never read. The values used here were all captured beforehand.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                  Constants.Enums.ActionType.Delete,
                                                  cl.ChangeText,
                                                  currentTaxStateFilingID,
                                                  ciCurrent.Data.Rows(0).Field(Of String)(Silos.TaxStateFiling.Fields.TAXSTATEFILINGFULLNAME),
                                                  currentTaxReturnID,
                                                  currentTaxReturnFullName,
                                                  Constants.Enums.DBChangeLogKey.TaxStateFiling,
                                                  WebUID)
                End If

                ' Finalised as a success only after any change log write completes.
                pr.Finalise(sql, startTime)

            Catch ex As SqlException

                pr.Finalise(sql, startTime, Nothing, Nothing, ex, False)

            Catch ex As Exception

                pr.Finalise(sql, startTime, Nothing, ex, Nothing, False)

            Finally

                ' Runs on success and failure alike, before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()

                conn.Dispose()

            End Try

            Return pr

        Finally

            ' Hides the hourglass on every exit, including refusals returned before it was shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

End Namespace
