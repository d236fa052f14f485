' Provides reading, saving and deleting of tax payment records through stored procedures, with an
' in-memory cache on the read path. Get checks the caller's web user when row security applies,
' drops expired entries from CacheItemList, reuses a cached entry whose id matches, and otherwise
' opens a connection with the credentials given to the constructor, fills a table, caps it at
' MaxRows and caches it. Save and Delete build procedure parameters, optionally collect old and
' new field values through ChangeLogHelper for a change log entry, run the procedure and then
' expire related cache. Delete also runs role and row security checks when a WebUID is given.
' Every method stamps RENNONOR.LastActivityDateTime and ends by calling the optional
' hide-hourglass callback on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPayment

''' <summary>
''' Each instance keeps its own cache list and credentials, so cached results are shared only among
''' callers using the same instance.
''' </summary>
Public Class API

    ''' <summary>
    ''' Thread-safe store of loaded results; Get removes expired entries by taking each item out and
    ''' re-adding only those still valid, and adds an item only after a fill succeeds.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment"
    ''' <summary>
    ''' Server, database, user name and password for every connection opened by Get, Save and
    ''' Delete; set once in the constructor and never changed.
    ''' </summary>
    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so no match and duplicate
            ' matches both give False; Get assigns CacheItemID from DateTime.Now.Ticks when it
            ' loads an item.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Only stores the credentials; no connection is opened until a method runs.
    ''' </summary>
    Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose Success and error details come from Finalise, so database errors
    ''' are reported in the result rather than thrown; the rows handed back go through ApplyLinq
    ''' with the caller's WebUID.
    ''' </summary>
    Public Shadows Function [Get](Optional ByVal TaxPaymentID? As Integer = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        ' Starts as a fresh item for the requested id; the cache search may replace it, and
        ' MasterData still being Nothing afterwards is the sign that nothing was found.
        Dim item As CacheItem = New CacheItem(TaxPaymentID)

        item.ProcName = "usp_GetTaxPayment"
        item.RootName = "TaxPayment"
        item.RootDisplayName = "TaxPayment"

        ' Stays Nothing unless a WebUID resolves to a user, in which case it holds the composite
        ' user name passed to every later Finalise call.
        Dim UID As String = Nothing

        'START SECURITY
        RENNONOR.LastActivityDateTime = Date.Now

        ' The outer Try exists so its Finally hides the hourglass on every return, including the
        ' early security returns.
        Try

            ' With row security on, a caller must supply WebUID; without it the item is finalised
            ' with the last flag True and returned before the cache or database is touched.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item
            End If

            If WebUID.HasValue Then
                ' A failed user lookup copies its error message into the result and stops; on
                ' success the first row is read directly for the user name.
                Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not ci.Success Then
                    item.Finalise(UID, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return item
                Else
                    UID = ci.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If
            'END SECURITY

            'clear cache items that have expired
            For n = 1 To CacheItemList.Count 'loop through all cahced items
                Dim taken As CacheItem = Nothing
                ' Runs once per item present when the loop starts; each pass takes one item and
                ' puts it back only if it has not expired. With the queue order a
                ' BlockingCollection uses by default, items A (expired), B and C give: take A and
                ' drop it, take B and re-add it, take C and re-add it, leaving B and C.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Entries are checked newest expiry first, and the first whose TaxPaymentID ExactMatch
            ' accepts against the requested id replaces item and ends the search; capped
            ' (IsMaxRows) and full entries go through that same test.
            For Each i As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime) 'loop through all cahced items
                If i.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(i.TaxPaymentID, TaxPaymentID) Then
                        Continue For
                    Else
                        item = i
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(i.TaxPaymentID, TaxPaymentID) Then 'get the first smallest match
                        item = i
                        Exit For
                    End If
                End If
            Next

            'no item found in cache - we have to go through all the steps to load the cache item
            If item.MasterData Is Nothing Then

                item.CacheItemID = DateTime.Now.Ticks 'set this Id so we know it originated from this cache (for linq operations)

                ' Timeout, cache lifetime in minutes and row cap are all looked up per procedure
                ' from RENNONOR.DataLayer, keyed by usp_GetTaxPayment.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment)

                ' start is taken before connecting and handed to Finalise in every outcome of the
                ' load.
                Dim cn As New Connection, oCmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable, start As Long = DateTime.Now.Ticks

                'set the parameters for this item, cloned from the PROC level paramaters
                item.Parameters = item.SQLParameters

                Try

                    ' The hourglass is shown only when a database load is needed; the
                    ' null-conditional call means no handler has to be set.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection's error text, so
                    ' it is reported through the general Exception handler below.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

                    'build the command and parameters
                    oCmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

                    oCmd.Parameters.AddRange(item.SQLParameters.ToArray()) 'transfer the SQL parameters to the command
                    da.SelectCommand = oCmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill runs; EndLoadData turns them back on and can throw if the loaded rows
                    ' break a constraint.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Rows beyond MaxRows are cut and the item flagged, e.g. MaxRows 500 with 520
                    ' rows returned keeps the first 500 and sets IsMaxRows. If MaxRows is Nothing
                    ' the comparison yields Nothing, which If treats as False, so no cap applies.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable()
                    End If

                    ' Only a load that reaches this point is cached; the catch paths finalise the
                    ' item without adding it, so a failed load is retried on the next call.
                    item.MasterData = dt 'set the data for this object
                    CacheItemList.Add(item) 'add the item into the cache

                    item.Finalise(UID, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SqlException and other exceptions go into different Finalise arguments, so
                    ' this handler has to stay ahead of the general Exception handler, which would
                    ' otherwise catch both.
                    item.Finalise(UID, start, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    item.Finalise(UID, start, Nothing, ex, Nothing, False)

                Finally

                    ' Runs whether the fill succeeded or failed, so the connection and adapter are
                    ' released on every path.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try

                ' A failed load returns here, before HandleDALIsMaxRows and ApplyLinq run.
                If Not item.Success Then Return item

            End If

            ' Capped results trigger the optional handler each time they are returned, whether
            ' just loaded or served from cache.
            If item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' Both cached and newly loaded items leave through ApplyLinq with this caller's
            ' WebUID.
            Return item.ApplyLinq(WebUID)

        Finally

            ' Runs on every exit, including early security returns made before any Show, so Hide
            ' can be called without a matching Show.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Inserts when TaxPaymentID is Nothing and updates when it has a value; the id reported by the
    ''' procedure becomes proc.ReturnValue.
    ''' </summary>
    Public Function Save(ByVal TaxPaymentID As Integer?,
                         ByVal TaxReturnID As Integer?,
                         ByVal TSJTypeID As Integer?,
                         ByVal PaymentBasisTypeID As Integer?,
                         ByVal TaxPaymentTypeID As Integer?,
                         ByVal CountryID As Integer?,
                         ByVal TaxTypeID As Integer?,
                         ByVal USStateID As Integer?,
                         ByVal CurrencyID As Integer?,
                         ByVal TaxDate As Date?,
                         ByVal TaxAmt As Decimal?,
                         Optional ByVal ClientID As Integer? = Nothing) As ProcResult

        Dim proc As New ProcResult, params As New List(Of SqlParameter), UID As String = Nothing

        ' blnIsUpdate feeds both ChangeLogHelper and the change type written after the save;
        ' blnHasChangeLog is read once so the steps before and after the save use the same
        ' setting.
        Dim blnIsUpdate As Boolean = TaxPaymentID.HasValue, blnHasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'params
            params.Add(ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPaymentID))
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            params.Add(ParameterHelper.CreateParameter("PaymentBasisTypeID", SqlDbType.Int, ParameterDirection.Input, PaymentBasisTypeID))
            params.Add(ParameterHelper.CreateParameter("TaxPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentTypeID))
            params.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            params.Add(ParameterHelper.CreateParameter("TaxTypeID", SqlDbType.Int, ParameterDirection.Input, TaxTypeID))
            params.Add(ParameterHelper.CreateParameter("USStateID", SqlDbType.Int, ParameterDirection.Input, USStateID))
            params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            ' SqlDbType.Date holds only a calendar date, so any time part of TaxDate is not kept
            ' by that parameter type.
            params.Add(ParameterHelper.CreateParameter("TaxDate", SqlDbType.Date, ParameterDirection.Input, TaxDate))
            params.Add(ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))


            proc.ProcName = "usp_SaveTaxPayment"
            proc.RootName = "TaxPayment"
            proc.Parameters = params
            proc.ProcType = Constants.Enums.ProcType.SAVE

            ' Shown before the change log lookups, so the hourglass covers them as well as the
            ' save.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' helper receives blnIsUpdate; item is reused after the save to read back the stored
            ' row.
            Dim helper As New ChangeLogHelper(blnIsUpdate), item As CacheItem = Nothing

            ' The OLD values stay Nothing for an insert, so each Compare below then gets Nothing
            ' as the old value.
            Dim parentTaxReturnID? As Integer = Nothing, OLDTaxReturnName As String = Nothing,
            OLDTaxPaymentID? As Integer = Nothing, OLDTaxReturnID? As Integer = Nothing, OLDTSJTypeID? As Integer = Nothing,
            OLDPaymentBasisTypeID? As Integer = Nothing, OLDTaxPaymentTypeID? As Integer = Nothing, OLDCountryID? As Integer = Nothing,
            OLDTaxTypeID? As Integer = Nothing, OLDUSStateID? As Integer = Nothing, OLDCurrencyID? As Integer = Nothing,
            OLDTaxDate? As Date = Nothing, OLDTaxAmt? As Decimal = Nothing

            If blnHasChangeLog Then

                If blnIsUpdate Then

                    ' Fetches the row as it is before the save, without a WebUID; if that fetch
                    ' fails the save stops before the database is written.
                    item = RENNONOR.DataLayer.TaxPayment.Get(TaxPaymentID)

                    If Not item.Success Then
                        proc.Finalise(Nothing, Nothing, item.ExtendedErrorMessage)
                        Return proc
                    End If

                    ' When no row comes back, every OLD value stays Nothing just as for an insert.
                    If GeneralHelpers.IsNotEmpty(item.Data) Then

                        OLDTaxPaymentID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXPAYMENTID)
                        OLDTaxReturnID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        OLDTSJTypeID = item.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        OLDPaymentBasisTypeID = item.Data.Rows(0).Field(Of Integer?)(Fields.PAYMENTBASISTYPEID)
                        OLDTaxPaymentTypeID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXPAYMENTTYPEID)
                        OLDCountryID = item.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        OLDTaxTypeID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXTYPEID)
                        OLDUSStateID = item.Data.Rows(0).Field(Of Integer?)(Fields.USSTATEID)
                        OLDCurrencyID = item.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        OLDTaxDate = item.Data.Rows(0).Field(Of Date?)(Fields.TAXDATE)
                        OLDTaxAmt = item.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)

                    End If

                End If

                helper.Compare("TaxPaymentID", TaxPaymentID, OLDTaxPaymentID)
                helper.Compare("TaxReturnID", TaxReturnID, OLDTaxReturnID)
                ' Lookup fields also pass display names for the new and old ids, each fetched by
                ' its own Get on the matching list; the ?. after SafeRows(0) yields Nothing
                ' instead of failing when SafeRows(0) gives Nothing.
                helper.Compare("Gift Relates To", TSJTypeID, OLDTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(OLDTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(OLDTSJTypeID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
                helper.Compare("Payment Basis", PaymentBasisTypeID, OLDPaymentBasisTypeID, If(PaymentBasisTypeID.HasValue, RENNONOR.DataLayer.PaymentBasisType.Get(PaymentBasisTypeID).Data.SafeRows(0)?.Field(Of String)(PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing), If(OLDPaymentBasisTypeID.HasValue, RENNONOR.DataLayer.PaymentBasisType.Get(OLDPaymentBasisTypeID).Data.SafeRows(0)?.Field(Of String)(PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing))
                helper.Compare("Payment Type", TaxPaymentTypeID, OLDTaxPaymentTypeID, If(TaxPaymentTypeID.HasValue, RENNONOR.DataLayer.TaxPaymentType.Get(TaxPaymentTypeID).Data.SafeRows(0)?.Field(Of String)(TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing), If(OLDTaxPaymentTypeID.HasValue, RENNONOR.DataLayer.TaxPaymentType.Get(OLDTaxPaymentTypeID).Data.SafeRows(0)?.Field(Of String)(TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing))
                helper.Compare("Country", CountryID, OLDCountryID, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(OLDCountryID.HasValue, RENNONOR.DataLayer.Country.Get(OLDCountryID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing))
                helper.Compare("Tax Type", TaxTypeID, OLDTaxTypeID, If(TaxTypeID.HasValue, RENNONOR.DataLayer.TaxType.Get(TaxTypeID).Data.SafeRows(0)?.Field(Of String)(TaxType.Fields.TAXTYPENAME), Nothing), If(OLDTaxTypeID.HasValue, RENNONOR.DataLayer.TaxType.Get(OLDTaxTypeID).Data.SafeRows(0)?.Field(Of String)(TaxType.Fields.TAXTYPENAME), Nothing))
                helper.Compare("US State", USStateID, OLDUSStateID, If(USStateID.HasValue, RENNONOR.DataLayer.USState.Get(USStateID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), Nothing), If(OLDUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(OLDUSStateID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), Nothing))
                helper.Compare("Currency", CurrencyID, OLDCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(OLDCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(OLDCurrencyID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing))
                helper.Compare("Tax Date", TaxDate, OLDTaxDate, Nothing, Nothing, True)
                helper.Compare("Tax Amt", TaxAmt, OLDTaxAmt)

            End If

            ' This connection is separate from any used by the Get calls above, and start is taken
            ' after those lookups, so the value handed to Finalise excludes them.
            Dim connection As New Connection, cmd As SqlCommand, start As Long = DateTime.Now.Ticks

            Try

                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                ' The command timeout comes from the per-procedure setting for usp_SaveTaxPayment.
                cmd = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPayment), .CommandText = proc.ProcName}
                cmd.Parameters.AddRange(params.ToArray())
                cmd.ExecuteNonQuery()
                ' The id is read from the InputOutput parameter after execution, looked up by the
                ' name "@TaxPaymentID", which must match the name given to the parameter created
                ' above. DBNull is turned into an exception, so the save is reported as failed
                ' even though ExecuteNonQuery finished.
                If cmd.Parameters("@TaxPaymentID").Value Is DBNull.Value Then Throw New Exception("No value was returned for " & "TaxPaymentID")
                proc.ReturnValue = CType(cmd.Parameters("@TaxPaymentID").Value, Integer?)
                ' Outside the web app, a cache-expiry record for usp_SaveTaxPayment is saved
                ' through DBWebCacheExpiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPayment)

                proc.Finalise(UID, start, Nothing, Nothing, Nothing)

            Catch ex As SqlException

                ' Same split as in Get: SqlException goes to the fifth Finalise argument, other
                ' exceptions to the fourth.
                proc.Finalise(UID, start, Nothing, Nothing, ex)

            Catch ex As Exception

                proc.Finalise(UID, start, Nothing, ex, Nothing)

            Finally

                ' Cache expiry sits in Finally, so it runs whether the save succeeded or failed,
                ' and before the change log Get below.
                CacheExpiry.ExpireSaveRelatedCache()

                ' A change log entry is written only after a successful save, and only when helper
                ' recorded a difference.
                If blnHasChangeLog AndAlso proc.Success Then

                    If helper.HasChanges Then

                        ' Re-reads the saved row by the returned id to get its parent TaxReturnID
                        ' and full name for the log entry.
                        item = RENNONOR.DataLayer.TaxPayment.Get(proc.ReturnValue)

                        parentTaxReturnID = item.Data.SafeRows(0)?.Field(Of Integer?)(TaxPayment.Fields.TAXRETURNID)

                        If parentTaxReturnID IsNot Nothing Then
                            ' The parent return's full name is looked up only when the saved row
                            ' carries a parent id.
                            OLDTaxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.Get(parentTaxReturnID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        End If

                        ' Passes 2 as the change type for an update and 1 for an insert, with the
                        ' text built by helper; Delete instead passes ChangeLogType.D and its
                        ' WebUID.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(blnIsUpdate, 2, 1), helper.ChangeText, proc.ReturnValue, item.Data.SafeRows(0)?.Field(Of String)(TaxPayment.Fields.TAXPAYMENTFULLNAME), parentTaxReturnID, OLDTaxReturnName, Constants.Enums.DBChangeLogKey.TaxPayment)

                    End If

                End If

                ' Closed last in Finally, after the change log work, so this connection stays open
                ' while the log entry is saved.
                connection?.CloseConn()
                connection.Dispose()

            End Try

            Return proc

        Finally

            ' Hides the hourglass on every path, including the early return when fetching the old
            ' row fails.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Deletes one tax payment. With a WebUID the caller must pass a role check and then a row
    ''' check before anything is deleted; without one, row security, when on, blocks the delete
    ''' outright.
    ''' </summary>
    Public Function Delete(ByVal TaxPaymentID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID? As Integer = Nothing) As ProcResult

        Dim OLDTaxPaymentID? As Integer = Nothing, params As New List(Of SqlParameter), proc As New ProcResult, UID As String = Nothing

        Dim blnHasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'params
            params.Add(ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentID))
            ' WebUID goes to the procedure as well as driving the security checks below.
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            'proc def
            proc.ProcName = "usp_DeleteTaxPayment"
            proc.RootName = "TaxPayment"
            proc.Parameters = params
            proc.ProcType = Constants.Enums.ProcType.DELETE

            'SECURITY
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Same refusal as in Get: the last Finalise flag is True and nothing is deleted.
                proc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return proc
            Else

                If WebUID.HasValue Then

                    'role level
                    Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not ci.Success Then
                        proc.Finalise(UID, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return proc
                    Else
                        UID = ci.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' When a WebUID is given, the user's own HASCHANGELOG setting replaces
                        ' RENNONOR.HasChangeLog for this delete.
                        blnHasChangeLog = ci.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                        ' Checks full access for the user's role, passing the fixed first argument
                        ' shown; any returned row counts as permission, and an empty result
                        ' refuses with the role message.
                        ci = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ci.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                        If Not ci.Success Then
                            proc.Finalise(UID, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return proc
                        ElseIf GeneralHelpers.IsEmpty(ci.Data) Then
                            proc.Finalise(UID, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return proc
                        End If

                    End If

                    '(row-level)
                    ci = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)

                    ' The row check runs for every WebUID caller after the role check and uses
                    ' ClientID; an empty result refuses with its own row-security message.
                    If Not ci.Success Then
                        proc.Finalise(UID, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return proc
                    ElseIf GeneralHelpers.IsEmpty(ci.Data) Then
                        proc.Finalise(UID, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return proc
                    End If

                End If

            End If

            'hour glass
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' helper is built with (False, True), unlike Save. item stays Nothing when no change
            ' log is wanted, which is why the later IsNotEmpty(item.Data) test comes after
            ' blnHasChangeLog in an AndAlso.
            Dim helper As New ChangeLogHelper(False, True), item As CacheItem = Nothing, parentTaxReturnID? As Integer = Nothing, OLDTaxReturnName As String = Nothing

            'change log

            If blnHasChangeLog Then
                ' Reads the row before deleting it, passing WebUID so the read runs under the
                ' caller's security; a failed read stops the delete.
                item = RENNONOR.DataLayer.TaxPayment.Get(TaxPaymentID, WebUID)
                If Not item.Success Then
                    proc.Finalise(Nothing, Nothing, item.ExtendedErrorMessage)
                    Return proc
                End If

                parentTaxReturnID = item.Data.SafeRows(0)?.Field(Of Integer?)(TaxPayment.Fields.TAXRETURNID)

                If parentTaxReturnID IsNot Nothing Then
                    OLDTaxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.Get(parentTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                ' Each old value is compared against Nothing, so every field of the row being
                ' removed is given Nothing as its new value.
                If GeneralHelpers.IsNotEmpty(item.Data) Then
                    OLDTaxPaymentID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXPAYMENTID)
                    Dim OLDTaxReturnID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID),
                    OLDTSJTypeID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID),
                    OLDPaymentBasisTypeID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.PAYMENTBASISTYPEID),
                    OLDTaxPaymentTypeID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXPAYMENTTYPEID),
                    OLDCountryID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID),
                    OLDTaxTypeID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXTYPEID),
                    OLDUSStateID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.USSTATEID),
                    OLDCurrencyID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID),
                    OLDTaxDate As Date? = item.Data.Rows(0).Field(Of Date?)(Fields.TAXDATE),
                    OLDTaxAmt As Decimal? = item.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)
                    helper.Compare("TaxPaymentID", Nothing, OLDTaxPaymentID)
                    helper.Compare("TaxReturnID", Nothing, OLDTaxReturnID)
                    ' WebUID sits in a different positional slot for each list's Get because each
                    ' has its own parameter order; shifting a comma would hand it to a different
                    ' parameter.
                    helper.Compare("Gift Relates To", Nothing, OLDTSJTypeID, Nothing, If(OLDTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(OLDTSJTypeID, , WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
                    helper.Compare("Payment Basis", Nothing, OLDPaymentBasisTypeID, Nothing, If(OLDPaymentBasisTypeID.HasValue, RENNONOR.DataLayer.PaymentBasisType.Get(OLDPaymentBasisTypeID, , WebUID).Data.SafeRows(0)?.Field(Of String)(PaymentBasisType.Fields.PAYMENTBASISTYPENAME), Nothing))
                    helper.Compare("Payment Type", Nothing, OLDTaxPaymentTypeID, Nothing, If(OLDTaxPaymentTypeID.HasValue, RENNONOR.DataLayer.TaxPaymentType.Get(OLDTaxPaymentTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxPaymentType.Fields.TAXPAYMENTTYPENAME), Nothing))
                    helper.Compare("Country", Nothing, OLDCountryID, Nothing, If(OLDCountryID.HasValue, RENNONOR.DataLayer.Country.Get(OLDCountryID, , , , WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing))
                    helper.Compare("Tax Type", Nothing, OLDTaxTypeID, Nothing, If(OLDTaxTypeID.HasValue, RENNONOR.DataLayer.TaxType.Get(OLDTaxTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxType.Fields.TAXTYPENAME), Nothing))
                    helper.Compare("US State", Nothing, OLDUSStateID, Nothing, If(OLDUSStateID.HasValue, RENNONOR.DataLayer.USState.Get(OLDUSStateID, , WebUID).Data.SafeRows(0)?.Field(Of String)(USState.Fields.USSTATENAME), Nothing))
                    helper.Compare("Currency", Nothing, OLDCurrencyID, Nothing, If(OLDCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(OLDCurrencyID, , , WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing))
                    helper.Compare("Tax Date", Nothing, OLDTaxDate, Nothing, Nothing, True)
                    helper.Compare("Tax Amt", Nothing, OLDTaxAmt)
                End If
            End If

            'exec the DELETE
            Dim connection As New Connection, start As Long = DateTime.Now.Ticks

            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                Dim cmd As New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxPayment), .CommandText = proc.ProcName}

                cmd.Parameters.AddRange(params.ToArray())
                ' No output is read; the delete counts as successful when the command finishes
                ' without an exception.
                cmd.ExecuteNonQuery()

                'cache expiry
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxPayment)

                'change log
                If blnHasChangeLog AndAlso GeneralHelpers.IsNotEmpty(item.Data) Then
                    ' The log entry is written inside the Try, only after ExecuteNonQuery
                    ' succeeds, using the id, name and parent details captured before the delete.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, helper.ChangeText, OLDTaxPaymentID, item.Data.Rows(0).Field(Of String)(Fields.TAXPAYMENTFULLNAME), parentTaxReturnID, OLDTaxReturnName, Constants.Enums.DBChangeLogKey.TaxPayment, WebUID)
                End If

                proc.Finalise(UID, start)
            Catch sql As SqlException
                proc.Finalise(UID, start, Nothing, Nothing, sql)
            Catch ex As Exception
                proc.Finalise(UID, start, Nothing, ex)
            Finally
                ' Related cache is expired whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()
            End Try

            Return proc


        Finally

            ' Runs on every exit, including the security refusals returned before the hourglass
            ' was shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

End Namespace
