' Provides cached reads, and audited saves and deletes, of tax property improvement rows through
' stored procedures, with row and role security checks driven by the optional web user. Get first
' runs the security gate, then prunes expired entries from the shared blocking collection. It then
' reuses a matching cached item or runs the select procedure and caches the result, and finally
' passes the item through ApplyLinq. Save and Delete build their parameter lists and run the same
' gate plus role and row permission lookups. When change logging is on, they capture the existing
' row for an audit comparison, execute the procedure, then expire related caches. Each public
' method records activity time on RENNONOR first, and hides the hourglass callback in an outer
' Finally, so the hide also runs on early security returns.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPropertyImprovement
    ''' <summary>
    ''' Holds one cache list per instance; the credentials given at construction are used for every
    ''' connection that Get, Save and Delete open.
    ''' </summary>
    Public Class API

#Region " Global "

        ''' <summary>
        ''' Set only in the constructor and read on each call to open a fresh connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe bag of cached query results shared by every Get call on this instance; Get
        ''' both prunes it and appends to it.
        ''' </summary>
        Private _CacheItemList As BlockingCollection(Of CacheItem)
        Private _CacheName As String

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
            Get
                Return _CacheItemList
            End Get
            Set(value As BlockingCollection(Of CacheItem))
                _CacheItemList = value
            End Set
        End Property

        Friend Property CacheName As String
            Get
                Return _CacheName
            End Get
            Set(value As String)
                _CacheName = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer: True only when exactly one cached entry has the given CacheItemID, so
        ''' no match and two matches both give False; Get assigns these IDs from DateTime.Now.Ticks.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Starts with an empty cache list and keeps the credentials used by every later
        ''' connection.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)()
            CacheName = "TaxPropertyImprovement"

            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " CRUD + C "

        ''' <summary>
        ''' Returns the rows for an improvement ID, from a cached entry when one matches the ID,
        ''' otherwise from the procedure. A missing ID (Nothing) is still compared with ExactMatch
        ''' against cached IDs and passed through the item's parameters, so an unfiltered query is
        ''' cached like any other.
        ''' </summary>
        Public Function [Get](Optional TaxPropertyImprovementID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

            ' Starts as an unfilled item keyed on the requested ID and is replaced below if a
            ' cached match is found; MasterData being Nothing later is what signals that the
            ' database must be queried.
            Dim cachedItem As New CacheItem(TaxPropertyImprovementID) With {
                .ProcName = "usp_GetTaxPropertyImprovement",
                .RootName = "TaxPropertyImprovement",
                .RootDisplayName = "TaxPropertyImprovement"
            }

            Dim userName As String = Nothing
            ' Set before any check, so even refused calls count as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
#Region " Row Security "

                ' With row security on, a call without a web user is finalised at once with the
                ' last Finalise flag set, and returns without touching the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cachedItem
                End If

                If WebUID.HasValue Then
                    ' On a failed user lookup, its extended error message is copied into the
                    ' returned item and no query runs.
                    Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        cachedItem.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cachedItem
                    End If
                    ' The composite user name from the first row is passed to every later Finalise
                    ' call.
                    userName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

#End Region

                ' Runs on every Get, before the lookup, taking each entry once and putting back
                ' those whose ExpiryDateTime has not passed.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Entries are scanned latest-expiry first, so if more than one entry matches the
                ' ID, the one that expires last is reused.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxPropertyImprovementID, TaxPropertyImprovementID) Then
                            cachedItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxPropertyImprovementID, TaxPropertyImprovementID) Then
                            cachedItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Only an item not found in the cache lacks MasterData, so this block runs the
                ' query; a reused entry goes straight to the max-rows and ApplyLinq steps.
                If cachedItem.MasterData Is Nothing Then

                    ' The creation time in ticks becomes this entry's CacheItemID, the value
                    ' CacheExists looks up.
                    cachedItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap are all read from settings keyed by this
                    ' procedure's enum value.
                    cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxPropertyImprovement)
                    cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxPropertyImprovement)
                    cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxPropertyImprovement)

                    Dim openConnection = New Connection()

                    Dim selectCommand As SqlCommand
                    Dim dataAdapter = New SqlDataAdapter()
                    Dim sqlDataTable As New DataTable()
                    ' Start ticks go to Finalise on every outcome of the query, failures included.
                    Dim queryStartTicks As Long = DateTime.Now.Ticks

                    ' Parameters is filled before the query runs, so it is set on the item even if
                    ' the query fails.
                    cachedItem.Parameters = cachedItem.SQLParameters

                    Try
                        ' Null-conditional call: the hourglass is shown only if a handler is
                        ' assigned.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying the connection error, so it
                        ' is reported through the general Catch below.
                        If Not openConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(openConnection.ConnectionError)

                        selectCommand = New SqlCommand() With {
                            .Connection = openConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cachedItem.QueryTimeout,
                            .CommandText = cachedItem.ProcName
                        }

                        ' The item's SQL parameters are converted to an array and attached to the
                        ' stored procedure command.
                        selectCommand.Parameters.AddRange(cachedItem.SQLParameters.ToArray())
                        dataAdapter.SelectCommand = selectCommand

                        ' BeginLoadData and EndLoadData bracket the fill, turning off
                        ' notifications, index maintenance and constraint checks while rows load.
                        sqlDataTable.BeginLoadData()
                        dataAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        Dim rowCount As Integer = sqlDataTable.Rows.Count
                        ' Rows beyond the cap are dropped and the item is flagged: with MaxRows
                        ' 500 and 620 rows returned, only the first 500 are kept and IsMaxRows
                        ' becomes True. If MaxRows has no value, the comparison yields Nothing,
                        ' which If treats as False, so the table is kept whole.
                        If rowCount > cachedItem.MaxRows Then
                            cachedItem.IsMaxRows = True
                            ' CopyToDataTable builds a new table holding only the taken rows.
                            sqlDataTable = sqlDataTable.AsEnumerable().Take(cachedItem.MaxRows.Value).CopyToDataTable()
                        End If

                        cachedItem.MasterData = sqlDataTable

                        ' Added only after a successful fill, so a failed query is never cached
                        ' and the next Get tries the database again.
                        CacheItemList.Add(cachedItem)

                        cachedItem.Finalise(userName, queryStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors go in the fifth Finalise argument and other exceptions in the
                        ' fourth, keeping the two kinds apart for callers.
                        cachedItem.Finalise(userName, queryStartTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        cachedItem.Finalise(userName, queryStartTicks, Nothing, ex, Nothing, False)

                    Finally
                        ' Connection and adapter are released on success and failure alike.
                        If openConnection IsNot Nothing Then
                            openConnection.CloseConn()
                        End If
                        openConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' A failed query returns the finalised item directly, skipping both the
                    ' max-rows handler and ApplyLinq.
                    If Not cachedItem.Success Then Return cachedItem
                End If

                ' Runs for cached and fresh items alike, so every Get that reuses a truncated
                ' entry notifies the handler again.
                If cachedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)

                ' What the caller receives is the result of ApplyLinq given the web user, whether
                ' the entry was cached or fresh.
                Return cachedItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit, including the early security returns that happen before the
                ' hourglass is shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Inserts when TaxPropertyImprovementID is Nothing and updates otherwise; the new or
        ''' existing ID comes back in ReturnValue. ClientID is used only for the row security check
        ''' and is not sent to the procedure.
        ''' </summary>
        Public Function Save(TaxPropertyImprovementID? As Integer, TaxPropertyID? As Integer, ImprovementTypeID? As Integer, OtherImprovementText As String, CurrencyID? As Integer, ImprovementDate? As Date, ImprovementAmt? As Decimal, _
            IsActive As Boolean, _
            Optional WebUID? As Integer = Nothing, Optional ClientID? As Integer = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim userName As String = Nothing

            ' A supplied ID means update; this also picks the change type written to the log
            ' later, 2 for an update and 1 for an insert.
            Dim isUpdating As Boolean = TaxPropertyImprovementID.HasValue
            ' Global change-log flag, replaced by the user's own flag when a web user is given.
            Dim audit As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput so the procedure can hand back the ID of a newly inserted row, which
                ' is read after execution.
                parameters.Add(ParameterHelper.CreateParameter("TaxPropertyImprovementID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPropertyImprovementID))
                parameters.Add(ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID))
                parameters.Add(ParameterHelper.CreateParameter("ImprovementTypeID", SqlDbType.Int, ParameterDirection.Input, ImprovementTypeID))
                parameters.Add(ParameterHelper.CreateParameter("OtherImprovementText", SqlDbType.VarChar, ParameterDirection.Input, OtherImprovementText))
                parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                parameters.Add(ParameterHelper.CreateParameter("ImprovementDate", SqlDbType.[Date], ParameterDirection.Input, ImprovementDate))
                parameters.Add(ParameterHelper.CreateParameter("ImprovementAmt", SqlDbType.Decimal, ParameterDirection.Input, ImprovementAmt))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' Built before the security checks, so refusals also come back as a finalised
                ' ProcResult naming the save procedure.
                Dim procOutcome As New ProcResult() With {
                    .ProcName = "usp_SaveTaxPropertyImprovement",
                    .RootName = "TaxPropertyImprovement",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.Save
                }

#Region " Row Security "

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procOutcome.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procOutcome
                End If

                If WebUID.HasValue Then
                    ' The security sequence is user lookup, then role permission, then row
                    ' permission; any failure or empty result ends the save before the database is
                    ' written.
                    Dim result As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If
                    userName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own HASCHANGELOG value overrides the global setting for this
                    ' call.
                    audit = result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Full-access role check, passing the constant 561 and the user's role ID; an
                    ' empty result is treated as no permission.
                    result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    If GeneralHelpers.IsEmpty(result.Data) Then
                        procOutcome.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    ' Row security is checked for ClientID and the web user; an empty result again
                    ' refuses the save.
                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    If GeneralHelpers.IsEmpty(result.Data) Then
                        procOutcome.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procOutcome
                    End If
                End If

#End Region

                ' Shown only once all checks pass; the outer Finally hides it either way.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The first flag marks an update; Delete builds its helper with the second flag
                ' instead.
                Dim changeLog As New ChangeLogHelper(isUpdating, False, False)

                Dim currentData As CacheItem = Nothing

                Dim oldTaxPropertyImprovementID As Integer? = Nothing
                Dim oldTaxPropertyID As Integer? = Nothing
                Dim oldImprovementTypeID As Integer? = Nothing
                Dim oldOtherImprovementText As String = Nothing
                Dim oldCurrencyID As Integer? = Nothing
                Dim oldImprovementDate As Date? = Nothing
                Dim oldImprovementAmt As Decimal? = Nothing
                ' A Boolean cannot hold Nothing, so this starts as False.
                Dim oldIsActive As Boolean = Nothing
                If audit Then
                    If isUpdating Then
                        ' Reads the row as it stands before the save; if that read fails, the save
                        ' is abandoned before anything is written.
                        currentData = RENNONOR.DataLayer.TaxPropertyImprovement.[Get](TaxPropertyImprovementID, WebUID)
                        If Not currentData.Success Then
                            procOutcome.Finalise(Nothing, Nothing, currentData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procOutcome
                        End If
                        ' An empty read leaves the old values at their defaults, and the
                        ' comparisons below run against those.
                        If GeneralHelpers.IsNotEmpty(currentData.Data) Then
                            oldTaxPropertyImprovementID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXPROPERTYIMPROVEMENTID)
                            oldTaxPropertyID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXPROPERTYID)
                            oldImprovementTypeID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.IMPROVEMENTTYPEID)
                            oldOtherImprovementText = currentData.Data.Rows(0).Field(Of String)(Fields.OTHERIMPROVEMENTTEXT)
                            oldCurrencyID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                            oldImprovementDate = currentData.Data.Rows(0).Field(Of Date?)(Fields.IMPROVEMENTDATE)
                            oldImprovementAmt = currentData.Data.Rows(0).Field(Of Decimal?)(Fields.IMPROVEMENTAMT)
                            oldIsActive = currentData.Data.Rows(0).Field(Of Boolean)(Fields.ISACTIVE)
                        End If
                    End If
                    ' For an insert every old value is a default, so the comparisons record the
                    ' new values. For lookup fields, the two arguments before the final flag are
                    ' display texts fetched for the new and old IDs, so the log shows names rather
                    ' than raw IDs. A missing lookup row gives Nothing through SafeRows and the
                    ' null-conditional.
                    changeLog.Compare("TaxPropertyImprovementID", TaxPropertyImprovementID, oldTaxPropertyImprovementID, Nothing, Nothing, False)
                    ' Each lookup here is a separate data layer Get, so one audited save can issue
                    ' up to two reads per lookup field.
                    changeLog.Compare("Rental Property", TaxPropertyID, oldTaxPropertyID, If(TaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty_SimpleList.Get(TaxPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS), Nothing), If(oldTaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty_SimpleList.Get(oldTaxPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS), Nothing), False)
                    changeLog.Compare("Improvement Type", ImprovementTypeID, oldImprovementTypeID, If(ImprovementTypeID.HasValue, RENNONOR.DataLayer.ImprovementType.[Get](ImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing), If(oldImprovementTypeID.HasValue, RENNONOR.DataLayer.ImprovementType.[Get](oldImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing), False)
                    changeLog.Compare("Other Description", OtherImprovementText, oldOtherImprovementText, Nothing, Nothing, False)
                    changeLog.Compare("Currency", CurrencyID, oldCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.[Get](CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(oldCurrencyID.HasValue, RENNONOR.DataLayer.Currency.[Get](oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                    ' The date comparison is the only one that passes True as the last flag.
                    changeLog.Compare("Improvement Date", ImprovementDate, oldImprovementDate, Nothing, Nothing, True)
                    changeLog.Compare("Improvement//Amount", ImprovementAmt, oldImprovementAmt, Nothing, Nothing, False)
                    changeLog.Compare("Active?", IsActive, oldIsActive, Nothing, Nothing, False)
                End If

                ' Each save opens its own connection, separate from the ones Get uses.
                Dim openConnection = New Connection()
                Dim queryStartTicks As Long = DateTime.Now.Ticks
                Try
                    If Not openConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(openConnection.ConnectionError)

                    Dim cmd = New SqlCommand() With {
                        .Connection = openConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxPropertyImprovement),
                        .CommandText = procOutcome.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray())

                    ' No rows are read back; the outcome comes from the output ID parameter.
                    cmd.ExecuteNonQuery()

                    ' A DBNull output ID counts as failure and is reported through the general
                    ' Catch, so ReturnValue stays unset.
                    If cmd.Parameters("@TaxPropertyImprovementID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxPropertyImprovementID")
                    End If

                    procOutcome.ReturnValue = cmd.Parameters("@TaxPropertyImprovementID").Value

                    ' Outside the web, records a cache expiry entry for the save procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxPropertyImprovement)

                    procOutcome.Finalise(userName, queryStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procOutcome.Finalise(userName, queryStartTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    procOutcome.Finalise(userName, queryStartTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Related caches are expired after every save attempt, whether or not it
                    ' succeeded.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The change log is written only for a successful save that changed something.
                    ' The saved row is re-read by its returned ID to get the tax return and full
                    ' name for the log entry.
                    If audit AndAlso procOutcome.Success AndAlso changeLog.HasChanges Then
                        Dim savedImprovement As CacheItem = RENNONOR.DataLayer.TaxPropertyImprovement.[Get](procOutcome.ReturnValue, WebUID)
                        Dim taxReturnID As Integer? = savedImprovement.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                        Dim taxReturnName As String = Nothing
                        If taxReturnID.HasValue Then taxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.[Get](taxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        ' Change type is 2 for an update and 1 for an insert, and the entry is
                        ' keyed by the returned ID.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdating, 2, 1), changeLog.ChangeText, procOutcome.ReturnValue, savedImprovement.Data.SafeRows(0)?.Field(Of String)(Fields.PROPERTYIMPROVEMENTFULLNAME), taxReturnID, taxReturnName, Enums.DBChangeLogKey.TaxPropertyImprovement, WebUID, Nothing, Nothing)
                    End If
                    If openConnection IsNot Nothing Then
                        openConnection.CloseConn()
                    End If
                    openConnection.Dispose()
                End Try

                ' Returned after the inner Finally, so cache expiry and logging have already run.
                Return procOutcome

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one improvement by ID behind the same security gate as Save; when auditing is
        ''' on, the row is read first so its values can be logged as removed.
        ''' </summary>
        Public Function Delete(TaxPropertyImprovementID? As Integer, Optional WebUID? As Integer = Nothing, Optional ClientID? As Integer = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim userName As String = Nothing

            Dim audit As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Plain input here, unlike Save, since no ID has to come back.
                parameters.Add(ParameterHelper.CreateParameter("TaxPropertyImprovementID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyImprovementID))
                parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim procOutcome As New ProcResult() With {
                    .ProcName = "usp_DeleteTaxPropertyImprovement",
                    .RootName = "TaxPropertyImprovement",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.Delete
                }

#Region " Row Security "

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procOutcome.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procOutcome
                End If

                If WebUID.HasValue Then
                    Dim result As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If
                    userName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    audit = result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    If GeneralHelpers.IsEmpty(result.Data) Then
                        procOutcome.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not result.Success Then
                        procOutcome.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If

                    If GeneralHelpers.IsEmpty(result.Data) Then
                        procOutcome.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procOutcome
                    End If
                End If

#End Region

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The second flag marks a delete.
                Dim changeLog As New ChangeLogHelper(False, True, False)

                Dim currentData As CacheItem = Nothing

                Dim oldTaxPropertyImprovementID As Integer? = Nothing
                Dim oldTaxPropertyID As Integer? = Nothing
                Dim oldImprovementTypeID As Integer? = Nothing
                Dim oldOtherImprovementText As String = Nothing
                Dim oldCurrencyID As Integer? = Nothing
                Dim oldImprovementDate As Date? = Nothing
                Dim oldImprovementAmt As Decimal? = Nothing
                ' Starts as False, since a Boolean cannot hold Nothing.
                Dim oldIsActive As Boolean = Nothing
                Dim oldTaxReturnID As Integer? = Nothing
                Dim oldTaxReturnName As String = Nothing
                If audit Then
                    ' Read before the delete runs, so the logged values and looked-up names come
                    ' from the row as it was.
                    currentData = RENNONOR.DataLayer.TaxPropertyImprovement.[Get](TaxPropertyImprovementID, WebUID)
                    If Not currentData.Success Then
                        procOutcome.Finalise(Nothing, Nothing, currentData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procOutcome
                    End If
                    ' For an empty result, SafeRows with the null-conditional yields Nothing, so
                    ' the tax return name lookup is skipped.
                    oldTaxReturnID = currentData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If oldTaxReturnID.HasValue Then oldTaxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.[Get](oldTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    If GeneralHelpers.IsNotEmpty(currentData.Data) Then
                        oldTaxPropertyImprovementID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXPROPERTYIMPROVEMENTID)
                        oldTaxPropertyID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXPROPERTYID)
                        oldImprovementTypeID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.IMPROVEMENTTYPEID)
                        oldOtherImprovementText = currentData.Data.Rows(0).Field(Of String)(Fields.OTHERIMPROVEMENTTEXT)
                        oldCurrencyID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        oldImprovementDate = currentData.Data.Rows(0).Field(Of Date?)(Fields.IMPROVEMENTDATE)
                        oldImprovementAmt = currentData.Data.Rows(0).Field(Of Decimal?)(Fields.IMPROVEMENTAMT)
                        oldIsActive = currentData.Data.Rows(0).Field(Of Boolean)(Fields.ISACTIVE)
                        ' New values are Nothing throughout, recording each field as removed;
                        ' these comparisons run only when a row was found.
                        changeLog.Compare("TaxPropertyImprovementID", Nothing, oldTaxPropertyImprovementID, Nothing, Nothing, False)
                        changeLog.Compare("Rental Property", Nothing, oldTaxPropertyID, Nothing, If(oldTaxPropertyID.HasValue, RENNONOR.DataLayer.TaxProperty_SimpleList.Get(oldTaxPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS), Nothing), False)
                        changeLog.Compare("Improvement Type", Nothing, oldImprovementTypeID, Nothing, If(oldImprovementTypeID.HasValue, RENNONOR.DataLayer.ImprovementType.[Get](oldImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing), False)
                        changeLog.Compare("Other Description", Nothing, oldOtherImprovementText, Nothing, Nothing, False)
                        changeLog.Compare("Currency", Nothing, oldCurrencyID, Nothing, If(oldCurrencyID.HasValue, RENNONOR.DataLayer.Currency.[Get](oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                        changeLog.Compare("Improvement Date", Nothing, oldImprovementDate, Nothing, Nothing, True)
                        changeLog.Compare("Improvement//Amount", Nothing, oldImprovementAmt, Nothing, Nothing, False)
                        changeLog.Compare("Active?", Nothing, oldIsActive, Nothing, Nothing, False)
                    End If
                End If

                Dim openConnection = New Connection()
                Dim queryStartTicks As Long = DateTime.Now.Ticks

                Try
                    If Not openConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(openConnection.ConnectionError)

                    Dim cmd = New SqlCommand() With {
                                .Connection = openConnection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxPropertyImprovement),
                                .CommandText = procOutcome.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray())

                    cmd.ExecuteNonQuery()

                    ' Outside the web, records a cache expiry entry for the delete procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxPropertyImprovement)

                    ' Unlike in Save, the log is written inside the Try after the procedure
                    ' succeeds, so an exception from it is caught and finalises the outcome as
                    ' failed. AndAlso keeps currentData, which stays Nothing when auditing is off,
                    ' from being touched.
                    If audit AndAlso GeneralHelpers.IsNotEmpty(currentData.Data) Then
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changeLog.ChangeText, oldTaxPropertyImprovementID, currentData.Data.Rows(0).Field(Of String)(Fields.PROPERTYIMPROVEMENTFULLNAME), oldTaxReturnID, oldTaxReturnName, Enums.DBChangeLogKey.TaxPropertyImprovement, WebUID, Nothing, Nothing)
                    End If

                    procOutcome.Finalise(userName, queryStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procOutcome.Finalise(userName, queryStartTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    procOutcome.Finalise(userName, queryStartTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Related caches are expired whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If openConnection IsNot Nothing Then
                        openConnection.CloseConn()
                    End If
                    openConnection.Dispose()
                End Try

                ' Returned after cleanup, carrying whichever Finalise outcome was recorded above.
                Return procOutcome

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
