' Provides cached reads and audited saves and deletes of tax unemployment benefit rows through
' three stored procedures. Each call opens a fresh SQL connection from the credentials given to
' the constructor. Get keeps fetched results in an in-memory collection of CacheItem objects,
' drops expired entries on every call and only queries the database when no matching cached item
' already holds data. Save and Delete follow one sequence: build parameters, enforce row security,
' resolve the user and check role and row permissions, capture old values for the change log, run
' the procedure, then expire related caches. Every public method records last activity on the
' shared RENNONOR state and hides the hourglass on exit.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxUnemploymentBenefit
Public Class API
    ''' <summary>
    ''' Supplies server, database, user name and password to every OpenConn call in Get, Save and
    ''' Delete; it is set once by the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Holds this instance's cached Get results; Get removes expired items from it and appends
    ''' freshly fetched ones, and the indexer below searches it by CacheItemID. A BlockingCollection
    ''' created without arguments is backed by a ConcurrentQueue, so items that are taken and
    ''' re-added keep their relative order.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxUnemploymentBenefit"

    ''' <summary>
    ''' Returns True only when exactly one cached item carries the given ID; an ID with no match, or
    ''' one shared by two items, gives a count other than 1 and so returns False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Returns a CacheItem for the requested ID: either a matching unexpired item from
    ''' CacheItemList, or a new one filled from usp_GetTaxUnemploymentBenefit. The caller receives
    ''' the result of ApplyLinq for WebUID. Failures are recorded through Finalise on the returned
    ''' item rather than thrown.
    ''' </summary>
    Public Function [Get](Optional TaxUnemploymentBenefitID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        ' Starts as a fresh item with no MasterData; if the cache search below replaces it with a
        ' stored item, the database fetch is skipped because MasterData is already set.
        Dim ret As New CacheItem(TaxUnemploymentBenefitID)
        ret.ProcName = "usp_GetTaxUnemploymentBenefit"
        ret.RootName = "TaxUnemploymentBenefit"
        ret.RootDisplayName = "TaxUnemploymentBenefit"
        Dim centralisedUserName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        ' The outer Finally hides the hourglass on every exit, including the early returns that
        ' happen before ShowDALHourGlass is invoked.
        Try
            ' if is row security enabled then if not webuid return nothing
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on, a call without a WebUID returns before touching the cache
                ' or the database; this is the only exit in Get that passes True as the last
                ' argument to Finalise.
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If

            ' fetch the username automatically if it exists, so we can log it
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                ' Reads the first row directly, so this relies on a successful user lookup
                ' returning at least one row; the name is passed to every later Finalise call for
                ' logging.
                centralisedUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' empty expired cache items
            For n = 1 To CacheItemList.Count
                ' Count is read once when the loop starts, so each item present at that moment is
                ' taken exactly once. Items still before their ExpiryDateTime go back on the end
                ' of the queue and expired ones are dropped. For example, three items with one
                ' expired leave two items afterwards, in their original order.
                Dim taken As CacheItem = Nothing
                ' If TryTake fails because the collection emptied in the meantime, nothing is
                ' re-added on that pass.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' check if we just want to return the data from cache or whether we are going to re-get it from db
            For Each item In (From i In CacheItemList
                                 Order By i.ExpiryDateTime Descending)
                ' Items are scanned newest expiry first, so when several cached items match the
                ' requested ID, the one expiring last is reused. Both branches apply the same
                ' ExactMatch test, so IsMaxRows does not change which item is chosen.
                If item.IsMaxRows Then
                    If Not item.TaxUnemploymentBenefitID.ExactMatch(TaxUnemploymentBenefitID) Then Continue For
                    ret = item
                    Exit For
                Else
                    If Not item.TaxUnemploymentBenefitID.ExactMatch(TaxUnemploymentBenefitID) Then Continue For
                    ret = item
                    Exit For
                End If
            Next

            ' if master data is nothing then get it from source
            If ret.MasterData Is Nothing Then
                ' A fresh fetch gets a time-based ID from DateTime.Now.Ticks, then reads the
                ' timeout, cache lifetime and row limit configured for this procedure.
                ret.CacheItemID = DateTime.Now.Ticks
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit)

                ' setup connection
                Dim DBConnection As New DAL.Framework.Connection
                Dim SQLDataAdapter As New SqlDataAdapter
                Dim SQLCommand As SqlCommand
                Dim tbl As New DataTable
                ' The start tick count is handed to Finalise on success and on both error paths.
                Dim Start As Long = DateTime.Now.Ticks
                ' Parameters records the same SQL parameter list that is added to the command
                ' below.
                ret.Parameters = ret.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, so it is
                    ' reported through the general catch like any other failure.
                    If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)

                    SQLCommand = New SqlCommand With {
                        .Connection = DBConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ret.QueryTimeout,
                        .CommandText = ret.ProcName
                    }
                    SQLCommand.Parameters.AddRange(ret.SQLParameters.ToArray)
                    SQLDataAdapter.SelectCommand = SQLCommand
                    ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
                    ' constraints while Fill adds rows.
                    tbl.BeginLoadData()
                    SQLDataAdapter.Fill(tbl)
                    tbl.EndLoadData()
                    ' Rows beyond MaxRows are cut off and the item is flagged. For example, 500
                    ' returned rows with a MaxRows of 200 keep the first 200 and set IsMaxRows,
                    ' which later triggers HandleDALIsMaxRows.
                    If tbl.Rows.Count > ret.MaxRows Then
                        ret.IsMaxRows = True
                        tbl = tbl.AsEnumerable().Take(ret.MaxRows).CopyToDataTable()
                    End If

                    ret.MasterData = tbl
                    ' Only items whose fill completed enter the cache; when the fill throws,
                    ' MasterData stays Nothing and nothing is added, so a later call with the same
                    ' ID queries again.
                    CacheItemList.Add(ret)
                    ret.Finalise(centralisedUserName, Start, Nothing, Nothing, Nothing, False)
                Catch ex1 As SqlException
                    ' SQL errors go in the fifth argument of Finalise and other exceptions in the
                    ' fourth, so callers can tell the two apart.
                    ret.Finalise(centralisedUserName, Start, Nothing, Nothing, ex1, False)
                Catch ex2 As Exception
                    ret.Finalise(centralisedUserName, Start, Nothing, ex2, Nothing, False)
                Finally
                    ' Cleanup runs whether or not the fill succeeded: the connection is closed and
                    ' disposed, and the adapter is disposed.
                    If DBConnection IsNot Nothing Then DBConnection.CloseConn()
                    DBConnection.Dispose()
                    SQLDataAdapter.Dispose()
                End Try
                ' A failed fetch returns here, skipping both the max-rows handler and ApplyLinq.
                If Not ret.Success Then Return ret
            End If
            ' Fires for cached and freshly fetched items alike whenever the chosen item was
            ' truncated.
            If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            Return ret.ApplyLinq(WebUID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Inserts when TaxUnemploymentBenefitID is Nothing and updates otherwise, through
    ''' usp_SaveTaxUnemploymentBenefit, and returns the saved row's ID in ReturnValue. ClientID is
    ''' used only for the row security check.
    ''' </summary>
    Public Function Save(TaxUnemploymentBenefitID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, CountryID As Integer?, CurrencyID As Integer?, BenefitAmt As Decimal?, WebUID As Integer?, BenefitTypeID As Integer?, OtherBenefitTypeName As String, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim ret As ProcResult
        Dim Parameters As New List(Of SqlParameter)
        Dim centralisedUserName As String = Nothing
        ' isUpdate decides both the change log type (Update or Insert) and whether old values are
        ' read before saving.
        Dim isUpdate As Boolean = TaxUnemploymentBenefitID.HasValue
        ' Defaults to the global change log setting; when a WebUID is given, it is replaced by
        ' that user's HASCHANGELOG flag.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ' create parameters
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxUnemploymentBenefitID", SqlDbType.Int, ParameterDirection.InputOutput, TaxUnemploymentBenefitID))
            ' The ID parameter added just before this one is InputOutput, so the procedure can
            ' send back the key it assigned on insert; that value is read after ExecuteNonQuery.
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BenefitAmt", SqlDbType.Decimal, ParameterDirection.Input, BenefitAmt))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BenefitTypeID", SqlDbType.Int, ParameterDirection.Input, BenefitTypeID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("OtherBenefitTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherBenefitTypeName))
            ' The ProcResult carries the parameter list and the SAVE type; Finalise later records
            ' the outcome and timing on it.
            ret = New ProcResult With {
                .ProcName = "usp_SaveTaxUnemploymentBenefit",
                .RootName = "TaxUnemploymentBenefit",
                .Parameters = Parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
                }

            ' if is row security enabled then if not webuid return nothing
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Same early exit as in Get: with row security on and no WebUID, nothing is
                ' checked or written.
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If

            ' fetch the username automatically if it exists, so we can log it
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                centralisedUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' From here on, the user's own HASCHANGELOG flag decides whether old values are
                ' compared and a change log row is written.
                hasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' check role access first 
                userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                ' The role check passes the fixed value 561 together with the user's role ID. Both
                ' a failed lookup and an empty result stop the save with a message before anything
                ' is written.
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                If userResult.Data.IsEmpty Then
                    ret.Finalise(centralisedUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ret
                End If
                ' Row security is checked against ClientID and WebUID only after role access
                ' passes; again, an empty result blocks the save.
                userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                If userResult.Data.IsEmpty Then
                    ret.Finalise(centralisedUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ret
                End If
            End If

            ' create change log
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' The helper is told whether this is an update. The Compare calls below collect field
            ' differences before the procedure runs, and HasChanges and ChangeText are read after
            ' the save.
            Dim cl As New DAL.Helpers.ChangeLogHelper(isUpdate, False, False)
            Dim oldData As CacheItem = Nothing
            Dim old_TaxUnemploymentBenefitID As Integer? = Nothing
            Dim old_TaxReturnName As String = Nothing
            Dim old_TaxReturnID As Integer? = Nothing
            Dim old_TSJTypeID As Integer? = Nothing
            Dim old_CountryID As Integer? = Nothing
            Dim old_CurrencyID As Integer? = Nothing
            Dim old_BenefitAmt As Decimal? = Nothing
            Dim old_BenefitTypeID As Integer? = Nothing
            Dim old_OtherBenefitTypeName As String = Nothing
            ' Old values are read only when change logging is on and the call is an update; an
            ' insert compares each new value against Nothing.
            If hasChangeLog Then
                ' get old data 
                If isUpdate Then
                    ' Reads the current row through the data layer's TaxUnemploymentBenefit.Get; a
                    ' failed read stops the save before the procedure runs.
                    oldData = RENNONOR.DataLayer.TaxUnemploymentBenefit.Get(TaxUnemploymentBenefitID, WebUID)
                    If Not oldData.Success Then
                        ret.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ret
                    End If
                    If oldData.Data.IsNotEmpty Then
                        old_TaxUnemploymentBenefitID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXUNEMPLOYMENTBENEFITID)
                        old_TaxReturnID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXRETURNID)
                        old_TSJTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TSJTYPEID)
                        old_CountryID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.COUNTRYID)
                        old_CurrencyID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.CURRENCYID)
                        old_BenefitAmt = oldData.Data.Rows(0).Field(Of Decimal?)(TaxUnemploymentBenefit.Fields.BENEFITAMT)
                        old_BenefitTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.BENEFITTYPEID)
                        old_OtherBenefitTypeName = oldData.Data.Rows(0).Field(Of String)(TaxUnemploymentBenefit.Fields.OTHERBENEFITTYPENAME)
                    End If
                End If

                ' Lookup fields pass both IDs and display names, each name taken from the first
                ' row of its lookup silo; the ?. after SafeRows leaves a name as Nothing when
                ' SafeRows returns Nothing. For example, changing CurrencyID from 1 to 2 compares
                ' the two IDs and supplies both CURRENCYCODE values.
                cl.Compare("TaxUnemploymentBenefitID", TaxUnemploymentBenefitID, old_TaxUnemploymentBenefitID, Nothing, Nothing, False)
                cl.Compare("TaxReturnID", TaxReturnID, old_TaxReturnID, Nothing, Nothing, False)
                cl.Compare("Benefit Recipient", TSJTypeID, old_TSJTypeID, If(TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(old_TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(old_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                cl.Compare("Country", CountryID, old_CountryID, If(CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(old_CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(old_CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                cl.Compare("Currency", CurrencyID, old_CurrencyID, If(CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(old_CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(old_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                cl.Compare("Amount", BenefitAmt, old_BenefitAmt, Nothing, Nothing, False)
                cl.Compare("Benefit Type", BenefitTypeID, old_BenefitTypeID, If(BenefitTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BenefitType.Get(BenefitTypeID, WebUID).Data, 0)?.Field(Of String)(BenefitType.Fields.BENEFITTYPENAME), Nothing), If(old_BenefitTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BenefitType.Get(old_BenefitTypeID, WebUID).Data, 0)?.Field(Of String)(BenefitType.Fields.BENEFITTYPENAME), Nothing), False)
                cl.Compare("Other Benefit Type", OtherBenefitTypeName, old_OtherBenefitTypeName, Nothing, Nothing, False)
            End If

            ' execute procedure
            Dim DBConnection As New Connection
            Dim Start As Long = DateTime.Now.Ticks
            Try
                ' As in Get, a failed open is rethrown with ConnectionError and lands in the
                ' general catch.
                If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)
                Dim SQLCommand As New SqlCommand With {
                    .Connection = DBConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxUnemploymentBenefit),
                    .CommandText = ret.ProcName
                }
                SQLCommand.Parameters.AddRange(Parameters.ToArray)
                ' ExecuteNonQuery returns no rows; the outcome is read from the output parameter
                ' below.
                SQLCommand.ExecuteNonQuery()
                ' A DBNull key means the procedure neither kept nor assigned an ID; this is
                ' treated as a failure and reported through the general catch.
                If SQLCommand.Parameters("@TaxUnemploymentBenefitID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxUnemploymentBenefitID")
                ret.ReturnValue = SQLCommand.Parameters("@TaxUnemploymentBenefitID").Value
                ' Outside the web context, the procedure's cache expiry is also saved to the
                ' database through DBWebCacheExpiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxUnemploymentBenefit)
                ret.Finalise(centralisedUserName, Start, Nothing, Nothing, Nothing, False)
            Catch ex1 As SqlException
                ret.Finalise(centralisedUserName, Start, Nothing, Nothing, ex1, False)
            Catch ex2 As Exception
                ret.Finalise(centralisedUserName, Start, Nothing, ex2, Nothing, False)
            Finally
                ' Related caches are expired in the Finally, so they are cleared even when the
                ' save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The change log is written only after a successful save that recorded
                ' differences. The saved row is re-read by ReturnValue to get its full name and
                ' tax return, and old_TaxReturnID is reused to hold the saved row's tax return ID.
                If hasChangeLog AndAlso ret.Success AndAlso cl.HasChanges Then
                    Dim itemData = RENNONOR.DataLayer.TaxUnemploymentBenefit.Get(ret.ReturnValue, WebUID)
                    old_TaxReturnID = GeneralHelpers.SafeRows(itemData.Data, 0)?.Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXRETURNID)
                    If old_TaxReturnID.HasValue Then
                        old_TaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(old_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' The entry is typed Update or Insert according to isUpdate and filed under
                    ' ReturnBenefit, along with the tax return ID and name.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, Constants.Enums.ChangeLogType.Update, Constants.Enums.ChangeLogType.Insert), cl.ChangeText, ret.ReturnValue, GeneralHelpers.SafeRows(itemData.Data, 0)?.Field(Of String)(TaxUnemploymentBenefit.Fields.UNEMPLOYMENTBENEFITFULLNAME), old_TaxReturnID, old_TaxReturnName, Constants.Enums.RootObjectType.ReturnBenefit, WebUID, Nothing, Nothing)
                End If
                ' Closing comes after the change log step, so the connection stays open while that
                ' step runs.
                If DBConnection IsNot Nothing Then DBConnection.CloseConn()
                DBConnection.Dispose()
            End Try
            Return ret
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Removes one row through usp_DeleteTaxUnemploymentBenefit after the same row security, user,
    ''' role and row permission checks as Save, and logs the deleted values when change logging is
    ''' on. The ID is passed as input only, and no ReturnValue is set.
    ''' </summary>
    Public Function Delete(TaxUnemploymentBenefitID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim ret As ProcResult
        Dim Parameters As New List(Of SqlParameter)
        Dim centralisedUserName As String = Nothing
        ' As in Save, the global default is replaced by the user's HASCHANGELOG flag when a WebUID
        ' is supplied.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ' create parameters 
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxUnemploymentBenefitID", SqlDbType.Int, ParameterDirection.Input, TaxUnemploymentBenefitID))
            Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            ret = New ProcResult With {
                .ProcName = "usp_DeleteTaxUnemploymentBenefit",
                .RootName = "TaxUnemploymentBenefit",
                .Parameters = Parameters,
                .ProcType = Constants.Enums.ProcType.DELETE
                }

            ' if is row security enabled then if not webuid return nothing
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If

            ' fetch the username automatically if it exists, so we can log it
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                centralisedUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' check role access first 
                userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                If userResult.Data.IsEmpty Then
                    ret.Finalise(centralisedUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ret
                End If
                ' Row permission is checked against ClientID after role access passes; an empty
                ' result blocks the delete.
                userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userResult.Success Then
                    ret.Finalise(centralisedUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                If userResult.Data.IsEmpty Then
                    ret.Finalise(centralisedUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ret
                End If
            End If

            ' create change log
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' Flagged as a delete rather than an update; every Compare below passes Nothing as the
            ' new value, so the change text lists the removed values.
            Dim cl As New DAL.Helpers.ChangeLogHelper(False, True, False)
            Dim oldData As CacheItem = Nothing
            Dim old_TaxUnemploymentBenefitID As Integer? = Nothing
            Dim old_TaxReturnName As String = Nothing
            Dim old_TaxReturnID As Integer? = Nothing
            Dim old_TSJTypeID As Integer? = Nothing
            Dim old_CountryID As Integer? = Nothing
            Dim old_CurrencyID As Integer? = Nothing
            Dim old_BenefitAmt As Decimal? = Nothing
            Dim old_BenefitTypeID As Integer? = Nothing
            Dim old_OtherBenefitTypeName As String = Nothing
            If hasChangeLog Then
                ' Old data must be read before the procedure runs, since the row is gone
                ' afterwards; unlike in Save, this read happens whenever change logging is on.
                oldData = RENNONOR.DataLayer.TaxUnemploymentBenefit.Get(TaxUnemploymentBenefitID, WebUID)
                If Not oldData.Success Then
                    ret.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                ' The tax return ID and name are taken through SafeRows before the emptiness
                ' check, and the ID is then read again from the same row inside it.
                old_TaxReturnID = GeneralHelpers.SafeRows(oldData.Data, 0)?.Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXRETURNID)
                If old_TaxReturnID.HasValue Then
                    old_TaxReturnName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(old_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If
                ' If the row is already missing, no comparisons are made and no change log is
                ' written later.
                If oldData.Data.IsNotEmpty Then
                    old_TaxUnemploymentBenefitID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXUNEMPLOYMENTBENEFITID)
                    old_TaxReturnID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TAXRETURNID)
                    old_TSJTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.TSJTYPEID)
                    old_CountryID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.COUNTRYID)
                    old_CurrencyID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.CURRENCYID)
                    old_BenefitAmt = oldData.Data.Rows(0).Field(Of Decimal?)(TaxUnemploymentBenefit.Fields.BENEFITAMT)
                    old_BenefitTypeID = oldData.Data.Rows(0).Field(Of Integer?)(TaxUnemploymentBenefit.Fields.BENEFITTYPEID)
                    old_OtherBenefitTypeName = oldData.Data.Rows(0).Field(Of String)(TaxUnemploymentBenefit.Fields.OTHERBENEFITTYPENAME)
                    cl.Compare("TaxUnemploymentBenefitID", Nothing, old_TaxUnemploymentBenefitID, Nothing, Nothing, False)
                    cl.Compare("TaxReturnID", Nothing, old_TaxReturnID, Nothing, Nothing, False)
                    cl.Compare("Benefit Recipient", Nothing, old_TSJTypeID, Nothing, If(old_TSJTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(old_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                    cl.Compare("Country", Nothing, old_CountryID, Nothing, If(old_CountryID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(old_CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                    cl.Compare("Currency", Nothing, old_CurrencyID, Nothing, If(old_CurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(old_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                    cl.Compare("Amount", Nothing, old_BenefitAmt, Nothing, Nothing, False)
                    cl.Compare("Benefit Type", Nothing, old_BenefitTypeID, Nothing, If(old_BenefitTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BenefitType.Get(old_BenefitTypeID, WebUID).Data, 0)?.Field(Of String)(BenefitType.Fields.BENEFITTYPENAME), Nothing), False)
                    cl.Compare("Other Benefit Type", Nothing, old_OtherBenefitTypeName, Nothing, Nothing, False)
                End If
            End If

            ' execute procedure
            Dim DBConnection As New DAL.Framework.Connection
            Dim Start As Long = DateTime.Now.Ticks
            Try
                If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)
                Dim SQLCommand As New SqlCommand With {
                    .Connection = DBConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxUnemploymentBenefit),
                    .CommandText = ret.ProcName
                }
                SQLCommand.Parameters.AddRange(Parameters.ToArray)
                ' The delete reports no output; success is taken as the absence of an exception.
                SQLCommand.ExecuteNonQuery()
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxUnemploymentBenefit)
                ' The log is written inside the Try, right after the delete, and only when old
                ' data was found. oldData is assigned only when hasChangeLog is True, which the
                ' AndAlso checks first.
                If hasChangeLog AndAlso oldData.Data.IsNotEmpty Then
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.Delete, cl.ChangeText, old_TaxUnemploymentBenefitID, oldData.Data.Rows(0).Field(Of String)(TaxUnemploymentBenefit.Fields.UNEMPLOYMENTBENEFITFULLNAME), old_TaxReturnID, old_TaxReturnName, Constants.Enums.RootObjectType.ReturnBenefit, WebUID, Nothing, Nothing)
                End If
                ret.Finalise(centralisedUserName, Start, Nothing, Nothing, Nothing, False)
            Catch ex1 As SqlException
                ret.Finalise(centralisedUserName, Start, Nothing, Nothing, ex1, False)
            Catch ex2 As Exception
                ret.Finalise(centralisedUserName, Start, Nothing, ex2, Nothing, False)
            Finally
                ' Delete-related caches expire in the Finally, on success and failure alike,
                ' before the connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If DBConnection IsNot Nothing Then DBConnection.CloseConn()
                DBConnection.Dispose()
            End Try
            ' The result is returned whatever the outcome; callers inspect it rather than catching
            ' exceptions.
            Return ret
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
