' Reads, saves and deletes TaxPFICSale records through stored procedures, with the connection
' opened from the credentials passed to the constructor. Get keeps filled results in a
' per-instance cache and discards expired entries on each call. It fills from the database only
' when no cached entry matches the requested ID, then passes the result through ApplyLinq. Save
' and Delete resolve the web user and check role and row security first. They then read the
' current row through the data layer's TaxPFICSale.Get to build change-log text, run the write
' procedure, expire related cache, and record a change-log entry when changes exist. Every public
' method updates RENNONOR.LastActivityDateTime first and hides the hourglass in an outer Finally,
' so early returns also hide it.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPFICSale
    Public Class API
        ''' <summary>
        ''' Set once by the constructor and used for every OpenConn call in Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache"
        ''' <summary>
        ''' Shared by every Get call on this instance; Get removes expired entries and appends each
        ''' successful fill, and BlockingCollection allows TryTake and Add from concurrent callers.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPFICSale"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached entry carries the id; no match or a duplicate
                ' id both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Builds a CacheItem describing usp_GetTaxPFICSale, then either replaces it with a
        ''' matching cached entry or fills it from the database, and returns the item after
        ''' ApplyLinq(WebUID).
        ''' </summary>
        Public Function [Get](Optional TaxPFICSaleID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            ' The new item starts with the requested ID; unless the cache search below replaces
            ' it, the MasterData check further down treats it as a miss and queries the database.
            Dim result As New CacheItem(TaxPFICSaleID)
            With result
                .ProcName = "usp_GetTaxPFICSale"
                .RootName = "TaxPFICSale"
                .RootDisplayName = "TaxPFICSale"
            End With

            Dim CompositeUsername As String = Nothing
            ' Activity time is stamped before any check, so even calls that return early count as
            ' activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' With row security on, a call without a WebUID returns at once with Finalise's
                ' last argument True, touching neither cache nor database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    ' A failed user lookup ends the call with that lookup's extended error; on
                    ' success the first row's composite username is kept for every later Finalise
                    ' call.
                    Dim webUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not webUserCacheItem.Success Then
                        result.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    Else
                        CompositeUsername = webUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' The loop bound is read once, so each existing entry is taken once and re-added
                ' only if its expiry is still in the future. BlockingCollection defaults to a FIFO
                ' queue, so re-added items go behind the ones not yet visited, and expired entries
                ' are dropped.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Entries are searched newest expiry first, so the most recently filled match
                ' wins. An entry is reused when ExactMatch holds for its TaxPFICSaleID, whether or
                ' not it was truncated to MaxRows.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cachedItem.TaxPFICSaleID, TaxPFICSaleID) Then
                            Continue For
                        Else
                            result = cachedItem
                            Exit For
                        End If
                    ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxPFICSaleID, TaxPFICSaleID) Then
                        result = cachedItem
                        Exit For
                    End If
                Next
                ' Cache miss: timeout, expiry minutes and row limit come from the data layer's
                ' per-procedure settings, and CacheItemID takes the current tick count.
                If result.MasterData Is Nothing Then
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPFICSale)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPFICSale)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPFICSale)
                    Dim Connection As New Framework.Connection
                    Dim Command As SqlCommand
                    Dim DataAdapter As New SqlDataAdapter
                    Dim DataTable As New DataTable
                    Dim startTime As Long = DateTime.Now.Ticks
                    ' Parameters records the same SQL parameters that are added to the command
                    ' below, so Finalise can report what was sent.
                    result.Parameters = result.SQLParameters
                    Try
                        ' The hourglass is shown only on the database path; the outer Finally
                        ' hides it on every path.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' OpenConn reports failure by returning False, so it is turned into an
                        ' exception for the generic catch to record with ConnectionError.
                        If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
                        Command = New SqlCommand() With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        Command.Parameters.AddRange(result.SQLParameters.ToArray)
                        DataAdapter.SelectCommand = Command
                        ' BeginLoadData and EndLoadData suspend notifications and constraint
                        ' checks while the adapter fills the table.
                        DataTable.BeginLoadData()
                        DataAdapter.Fill(DataTable)
                        DataTable.EndLoadData()
                        ' With MaxRows 500 and 750 rows returned, IsMaxRows becomes True and only
                        ' the first 500 rows are kept. If MaxRows is Nothing, the comparison
                        ' yields Nothing, the If treats it as False, and nothing is truncated.
                        If DataTable.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            DataTable = DataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = DataTable
                        ' Only a successful fill is cached; an exception skips this Add, so failed
                        ' results never enter CacheItemList.
                        CacheItemList.Add(result)
                        result.Finalise(CompositeUsername, startTime, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        result.Finalise(CompositeUsername, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(CompositeUsername, startTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Connection and adapter are released whether the fill succeeded or threw.
                        If Connection IsNot Nothing Then Connection.CloseConn()
                        Connection.Dispose()
                        DataAdapter.Dispose()
                    End Try
                    ' A failed fill is returned as is, skipping the max-rows handler and
                    ' ApplyLinq.
                    If Not result.Success Then Return result
                End If

                ' The max-rows handler runs for truncated results whether they were just filled or
                ' taken from the cache.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                Return result.ApplyLinq(WebUID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Checks the caller's permissions, captures the stored values for the change log, runs
        ''' usp_SaveTaxPFICSale, and returns the ID the procedure writes back in
        ''' ProcResult.ReturnValue.
        ''' </summary>
        Public Function Save(TaxPFICSaleID As Integer?,
                             TaxPFICID As Integer?,
                             PurchaseValue As Decimal?,
                             SaleDate As Date?,
                             SaleNoOfUnits As Decimal?,
                             SaleValue As Decimal?,
                             SoldInFullYNAnswerID As Integer?,
                             Optional WebUID As Integer? = Nothing,
                                Optional ClientID As Integer? = Nothing
                             ) As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim CompositeUsername As String = Nothing
            ' True whenever an ID is supplied. This flag is passed to ChangeLogHelper, decides
            ' whether the stored row is loaded for comparison, and picks change-log type 2 over 1.
            Dim Inserting = TaxPFICSaleID.HasValue
            ' Global default, replaced by the web user's own HASCHANGELOG value when a WebUID
            ' resolves.
            Dim HasChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' InputOutput lets the procedure write the record's ID back into this parameter;
                ' it is read after ExecuteNonQuery.
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxPFICSaleID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPFICSaleID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseValue", SqlDbType.Decimal, ParameterDirection.Input, PurchaseValue))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("SaleDate", SqlDbType.Date, ParameterDirection.Input, SaleDate))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("SaleNoOfUnits", SqlDbType.Decimal, ParameterDirection.Input, SaleNoOfUnits))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("SaleValue", SqlDbType.Decimal, ParameterDirection.Input, SaleValue))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("SoldInFullYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SoldInFullYNAnswerID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' The parameter list is attached so Finalise can report it with the outcome.
                Dim ProcResult As New ProcResult With {.ProcName = "usp_SaveTaxPFICSale", .RootName = "TaxPFICSale", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                ' Same row-security short-circuit as Get: no WebUID means an immediate return with
                ' the last Finalise flag True.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ProcResult
                End If

                ' Three checks run in order, each ending the call on failure: user lookup, role
                ' full access (fixed value 561 with the user's role ID), and row security for
                ' ClientID. An empty result from either of the last two is a denial with a fixed
                ' message.
                If WebUID.HasValue Then
                    Dim webUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    Else
                        CompositeUsername = webUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        HasChangeLog = webUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                    End If

                    webUserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webUserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    ElseIf GeneralHelpers.IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return ProcResult
                    End If

                    webUserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    ElseIf GeneralHelpers.IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return ProcResult
                    End If

                End If

                ' Shown only after every permission check has passed; hidden by the outer Finally.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim CH As New Helpers.ChangeLogHelper(Inserting, False, False)
                Dim cacheItem1 As CacheItem = Nothing
                Dim DBTaxReturnID As Integer? = Nothing
                Dim DBTaxReturnEntityName As String = Nothing
                Dim DBTaxPFICSaleID As Integer? = Nothing
                Dim DBTaxPFICID As Integer? = Nothing
                Dim DBPurchaseValue As Decimal? = Nothing
                Dim DBSaleDate As Date? = Nothing
                Dim DBSaleNoOfUnits As Decimal? = Nothing
                Dim DBSaleValue As Decimal? = Nothing
                Dim DBSoldInFullYNAnswerID As Integer? = Nothing
                ' Stored values are loaded only when Inserting is True; otherwise every DB
                ' variable stays Nothing, so each supplied value is compared against Nothing. A
                ' missing row also leaves them Nothing.
                If HasChangeLog Then
                    If Inserting Then
                        ' Goes through the shared data layer, so the answer may come from that
                        ' instance's cache rather than a fresh query.
                        cacheItem1 = RENNONOR.DataLayer.TaxPFICSale.Get(TaxPFICSaleID, WebUID)
                        If Not cacheItem1.Success Then
                            ProcResult.Finalise(Nothing, Nothing, cacheItem1.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return ProcResult
                        End If
                        If GeneralHelpers.IsNotEmpty(cacheItem1.Data) Then
                            DBTaxPFICSaleID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICSALEID)
                            DBTaxPFICID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICID)
                            DBPurchaseValue = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.PURCHASEVALUE)
                            DBSaleDate = cacheItem1.Data.Rows(0).Field(Of Date?)(Fields.SALEDATE)
                            DBSaleNoOfUnits = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.SALENOOFUNITS)
                            DBSaleValue = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.SALEVALUE)
                            DBSoldInFullYNAnswerID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.SOLDINFULLYNANSWERID)
                        End If
                    End If
                    ' Each Compare gets a label, new value and old value, plus optional display
                    ' texts; the final True appears only for the date field.
                    CH.Compare("TaxPFICSaleID", TaxPFICSaleID, DBTaxPFICSaleID, Nothing, Nothing, False)
                    ' For lookup IDs the display names come from the simple list; SafeRows(0)?.
                    ' gives Nothing when the lookup returns no row.
                    CH.Compare("PFICID", TaxPFICID, DBTaxPFICID,
                               If(TaxPFICID.HasValue, RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(TaxPFICID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxPFIC_SimpleList.Fields.TAXPFICFULLNAME), Nothing),
                               If(DBTaxPFICID.HasValue, RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(DBTaxPFICID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxPFIC_SimpleList.Fields.TAXPFICFULLNAME), Nothing),
                               False)
                    CH.Compare("Purchased Units Value", PurchaseValue, DBPurchaseValue, Nothing, Nothing, False)
                    CH.Compare("Date Units Sold", SaleDate, DBSaleDate, Nothing, Nothing, True)
                    CH.Compare("Units Sold", SaleNoOfUnits, DBSaleNoOfUnits, Nothing, Nothing, False)
                    CH.Compare("Sold Units Value", SaleValue, DBSaleValue, Nothing, Nothing, False)
                    CH.Compare("Entire Account Sold?", SoldInFullYNAnswerID, DBSoldInFullYNAnswerID,
                               If(SoldInFullYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, SoldInFullYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                               If(DBSoldInFullYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, DBSoldInFullYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                               False)
                End If

                ' The save runs on its own connection, opened after the change-log reads have
                ' finished.
                Dim Connection = New Framework.Connection
                Dim startTime As Long = DateTime.Now.Ticks
                Try
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
                    Dim Command As New SqlCommand() With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxPFICSale), .CommandText = ProcResult.ProcName}
                    Command.Parameters.AddRange(Parameters.ToArray)
                    Command.ExecuteNonQuery()
                    ' A DBNull output means no ID came back; throwing routes it to the generic
                    ' catch, so ProcResult is marked failed.
                    If Command.Parameters("@TaxPFICSaleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxPFICSaleID")
                    ProcResult.ReturnValue = Command.Parameters("@TaxPFICSaleID").Value
                    ' Outside web mode, a cache-expiry record is saved for this procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxPFICSale)
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' Related cache is expired after both successful and failed saves.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' A change-log entry is written only after a successful save with detected
                    ' differences. The row is re-read by the returned ID to get its tax return ID
                    ' and full name.
                    If HasChangeLog AndAlso ProcResult.Success AndAlso CH.HasChanges Then
                        Dim cacheItem2 = RENNONOR.DataLayer.TaxPFICSale.Get(ProcResult.ReturnValue, WebUID)
                        DBTaxReturnID = cacheItem2.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                        If DBTaxReturnID.HasValue Then DBTaxReturnEntityName = RENNONOR.DataLayer.TaxReturn_Simple.Get(DBTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                        ' Change-log type is 2 when Inserting is True and 1 otherwise; the
                        ' record's full name comes from the re-read row.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(Inserting, 2, 1), CH.ChangeText, ProcResult.ReturnValue, cacheItem2.Data.SafeRows(0)?.Field(Of String)(Fields.TAXPFICSALEFULLNAME), DBTaxReturnID, DBTaxReturnEntityName, Constants.Enums.DBChangeLogKey.TaxPFICSale, WebUID, Nothing, Nothing)
                    End If
                    If Connection IsNot Nothing Then Connection.CloseConn()
                    Connection.Dispose()
                End Try

                Return ProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Checks permissions like Save, captures the stored row for the change log before deleting
        ''' it, then runs usp_DeleteTaxPFICSale.
        ''' </summary>
        Public Function Delete(TaxPFICSaleID As Integer?,
                               Optional WebUID As Integer? = Nothing,
                                Optional ClientID As Integer? = Nothing
                               ) As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim CompositeUsername As String = Nothing
            Dim HasChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Input only, since delete returns no ID.
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxPFICSaleID", SqlDbType.Int, ParameterDirection.Input, TaxPFICSaleID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim ProcResult As New ProcResult With {.ProcName = "usp_DeleteTaxPFICSale", .RootName = "TaxPFICSale", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.DELETE}

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ProcResult
                End If

                If WebUID.HasValue Then
                    Dim webUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    Else
                        CompositeUsername = webUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        HasChangeLog = webUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                    End If

                    webUserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webUserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    ElseIf GeneralHelpers.IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return ProcResult
                    End If

                    webUserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    ElseIf GeneralHelpers.IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return ProcResult
                    End If

                End If

                RENNONOR.ShowDALHourGlass?.Invoke()
                ' Unlike Save, the helper is built with its first flag False and its second True.
                Dim CH As New Helpers.ChangeLogHelper(False, True, False)
                Dim cacheItem1 As CacheItem = Nothing
                Dim DBTaxReturnID As Integer? = Nothing
                Dim DBTaxReturnEntityName As String = Nothing
                Dim DBTaxPFICSaleID As Integer? = Nothing
                Dim DBTaxPFICID As Integer? = Nothing
                Dim DBPurchaseValue As Decimal? = Nothing
                Dim DBSaleDate As Date? = Nothing
                Dim DBSaleNoOfUnits As Decimal? = Nothing
                Dim DBSaleValue As Decimal? = Nothing
                Dim DBSoldInFullYNAnswerID As Integer? = Nothing
                ' The row must be read before the delete, because it is gone afterwards; a failed
                ' read ends the call.
                If HasChangeLog Then
                    cacheItem1 = RENNONOR.DataLayer.TaxPFICSale.Get(TaxPFICSaleID, WebUID)
                    If Not cacheItem1.Success Then
                        ProcResult.Finalise(Nothing, Nothing, cacheItem1.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    End If
                    ' SafeRows gives Nothing for the tax return ID when no row came back.
                    DBTaxReturnID = cacheItem1.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If DBTaxReturnID.HasValue Then DBTaxReturnEntityName = RENNONOR.DataLayer.TaxReturn_Simple.Get(DBTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    If GeneralHelpers.IsNotEmpty(cacheItem1.Data) Then
                        DBTaxPFICSaleID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICSALEID)
                        DBTaxPFICID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.TAXPFICID)
                        DBPurchaseValue = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.PURCHASEVALUE)
                        DBSaleDate = cacheItem1.Data.Rows(0).Field(Of Date?)(Fields.SALEDATE)
                        DBSaleNoOfUnits = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.SALENOOFUNITS)
                        DBSaleValue = cacheItem1.Data.Rows(0).Field(Of Decimal?)(Fields.SALEVALUE)
                        DBSoldInFullYNAnswerID = cacheItem1.Data.Rows(0).Field(Of Integer?)(Fields.SOLDINFULLYNANSWERID)
                        ' Each new value is a typed Nothing, so every stored field is recorded as
                        ' changing to empty.
                        CH.Compare("TaxPFICSaleID", CType(Nothing, Integer?), DBTaxPFICSaleID, Nothing, Nothing, False)
                        CH.Compare("PFICID", CType(Nothing, Integer?), DBTaxPFICID, Nothing,
                                   If(DBTaxPFICID.HasValue, RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(DBTaxPFICID, Nothing, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxPFIC_SimpleList.Fields.TAXPFICFULLNAME), Nothing),
                                   False)
                        CH.Compare("Purchased Units Value", CType(Nothing, Decimal?), DBPurchaseValue, Nothing, Nothing, False)
                        CH.Compare("Date Units Sold", CType(Nothing, Date?), DBSaleDate, Nothing, Nothing, True)
                        CH.Compare("Units Sold", CType(Nothing, Decimal?), DBSaleNoOfUnits, Nothing, Nothing, False)
                        CH.Compare("Sold Units Value", CType(Nothing, Decimal?), DBSaleValue, Nothing, Nothing, False)
                        CH.Compare("Entire Account Sold?", CType(Nothing, Integer?), DBSoldInFullYNAnswerID, Nothing,
                                   If(DBSoldInFullYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, DBSoldInFullYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                   False)
                    End If
                End If

                Dim Connection = New Framework.Connection
                Dim startTime As Long = DateTime.Now.Ticks
                Try
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
                    Dim Command As New SqlCommand() With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxPFICSale), .CommandText = ProcResult.ProcName}
                    Command.Parameters.AddRange(Parameters.ToArray)
                    Command.ExecuteNonQuery()
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxPFICSale)
                    ' The change log is written inside the Try after the delete succeeds, using
                    ' the ID and name captured beforehand. A failure here lands in the catches and
                    ' marks ProcResult failed.
                    If HasChangeLog AndAlso GeneralHelpers.IsNotEmpty(cacheItem1.Data) Then RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, CH.ChangeText, DBTaxPFICSaleID, cacheItem1.Data.Rows(0).Field(Of String)(Fields.TAXPFICSALEFULLNAME), DBTaxReturnID, DBTaxReturnEntityName, Constants.Enums.DBChangeLogKey.TaxPFICSale, WebUID, Nothing, Nothing)
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ProcResult.Finalise(CompositeUsername, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' Delete-related cache is expired whether the delete succeeded or not.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If Connection IsNot Nothing Then Connection.CloseConn()
                    Connection.Dispose()
                End Try

                ' Early returns inside this Try still pass through the outer Finally, which hides
                ' the hourglass.
                Return ProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
