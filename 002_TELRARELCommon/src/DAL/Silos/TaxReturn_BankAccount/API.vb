' Reads and saves the bank-account details of a tax return through two stored procedures. Get
' serves results from an in-process cache keyed by TaxReturnID and queries the database only on a
' miss. On success it returns CacheItem.ApplyLinq's output, so each caller gets its own copy
' filtered by row security. Save checks the user, role and row security. It may read the current
' row through Get to build a change log, runs the save procedure, and then expires related cache.
' Both methods report database and security failures by calling Finalise on the returned object.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_BankAccount

Public Class API
    ''' <summary>
    ''' Connection details used for every database call in this class, fixed at construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    
    ''' <summary>
    ''' Shared cache of earlier Get results. Get prunes it by taking each item out with TryTake and
    ''' re-adding only the live ones.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_BankAccount"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match and duplicates both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim cached = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
            Return cached = 1
        End Get
    End Property

    ''' <summary>
    ''' TaxReturnID is the cache key and the procedure parameter. WebUID selects the user whose row
    ''' security filters the returned rows.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim CacheItem As New CacheItem(TaxReturnID)
        
        CacheItem.ProcName = "usp_GetTaxReturn_BankAccount"
        CacheItem.RootName = "TaxReturn_BankAccount"
        CacheItem.RootDisplayName = "TDO"

        Dim CompositeUsername As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' With row security on, a call without a WebUID is finalised and returned without
            ' reading the cache or the database.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return CacheItem
            End If

            If WebUID.HasValue Then
                ' The user lookup supplies the composite user name passed to each later Finalise;
                ' a failed lookup ends the call with that error.
                Dim UserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If UserResult.Success = False Then
                    CacheItem.Finalise(CompositeUsername, Nothing, UserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return CacheItem
                End If
                CompositeUsername = UserResult.Data.Rows(0).Field(Of String)(silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            ' Removes expired items. The loop bound is read once, and each pass takes one item and
            ' re-adds it only if its expiry is still ahead. For example, three cached items with
            ' one expired leave two.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Items are checked by latest expiry first, so the most recently cached match wins.
            ' Both branches accept an item only when its TaxReturnID matches exactly, whether or
            ' not that item was truncated.
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                    CacheItem = item
                    Exit For
                End If
                If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                CacheItem = item
                Exit For
            Next
            
            ' A hit replaces CacheItem with the cached item, which already has MasterData, so only
            ' a miss reaches the database.
            If CacheItem.MasterData Is Nothing Then
                ' The current tick count becomes the new cache item's ID.
                CacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row limit all come from per-procedure settings.
                CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_BankAccount)
                CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_BankAccount)
                CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_BankAccount)
                
                Dim Connection As New Connection
                Dim Command As SqlClient.SqlCommand = Nothing
                Dim DataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim MasterData As New DataTable
                Dim ExecutionStartTicks As Long = DateTime.Now.Ticks
                ' Keeps a parameter list on the item; the command below gets a separate fresh list
                ' from SQLParameters.
                CacheItem.Parameters = CacheItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
                    
                    Command = New SqlClient.SqlCommand With {
                        .Connection = Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CacheItem.QueryTimeout,
                        .CommandText = CacheItem.ProcName
                    }
                    Command.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    DataAdapter.SelectCommand = Command

                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' while Fill loads the rows.
                    MasterData.BeginLoadData()
                    DataAdapter.Fill(MasterData)
                    MasterData.EndLoadData()

                    
                    Dim RowCount = MasterData.Rows.Count
                    
                    ' If MaxRows is null, the comparison yields Nothing and the branch is skipped.
                    ' For example, MaxRows 500 and 620 returned rows keep the first 500 and set
                    ' IsMaxRows.
                    If RowCount > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        MasterData = (From row In MasterData Take CacheItem.MaxRows.Value).CopyToDataTable()
                    End If

                    CacheItem.MasterData = MasterData
                    ' Only a loaded, possibly truncated result is cached; an exception while
                    ' opening or filling skips this Add.
                    CacheItemList.Add(CacheItem)
                    
                    CacheItem.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, Nothing, Nothing, False)
                    
                Catch ex As SqlClient.SqlException
                    CacheItem.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    CacheItem.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Closes and disposes the connection and adapter whether the query succeeded
                    ' or not.
                    If Connection IsNot Nothing Then
                        Connection.CloseConn()
                    End If
                    Connection.Dispose()
                    DataAdapter.Dispose()
                End Try

                ' A failed load returns the unfiltered failed item directly, skipping the max-rows
                ' hook and filtering.
                If Not CacheItem.Success Then
                    Return CacheItem
                End If
            End If

            If CacheItem.IsMaxRows Then
                ' Lets the host react to truncated results, for cache hits as well as fresh loads.
                RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If
            
            ' Gives the caller a filtered copy, so the cached table stays intact for later calls.
            Return CacheItem.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    

    ''' <summary>
    ''' TaxReturnID both identifies the row and receives the saved ID back. A null value marks a new
    ''' record, which also sets the change-log type. ClientID is used only in the row-security
    ''' check.
    ''' </summary>
    Public Function Save(
        TaxReturnID As Integer?, 
        USBankYNANswerID As Integer?, 
        USBankAccountNo As String, 
        USBankRoutingNo As String, 
        USBankAccountTypeID As Integer?, 
        Optional WebUID As Integer? = Nothing, 
        Optional ClientID As Integer? = Nothing) As ProcResult

        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim CompositeUsername As String = Nothing
        Dim TaxReturnIDIsNotNull = TaxReturnID.HasValue
        ' Defaults to the RENNONOR setting; when a WebUID is given, the user's own flag replaces
        ' it.
        Dim TaxReturn_BankAccountHasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' InputOutput lets the procedure return the ID it saved under, which becomes
            ' ProcResult.ReturnValue.
            SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            SQLParameters.Add(ParameterHelper.CreateParameter("USBankYNANswerID", System.Data.SqlDbType.Int, ParameterDirection.Input, USBankYNANswerID))
            SQLParameters.Add(ParameterHelper.CreateParameter("USBankAccountNo", System.Data.SqlDbType.VarChar, ParameterDirection.Input, USBankAccountNo))
            SQLParameters.Add(ParameterHelper.CreateParameter("USBankRoutingNo", System.Data.SqlDbType.VarChar, ParameterDirection.Input, USBankRoutingNo))
            SQLParameters.Add(ParameterHelper.CreateParameter("USBankAccountTypeID", System.Data.SqlDbType.Int, ParameterDirection.Input, USBankAccountTypeID))
            SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", System.Data.SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim ProcResult As New ProcResult() With
            {
                .ProcName = "usp_SaveTaxReturn_BankAccount",
                .RootName = "TaxReturn_BankAccount",
                .Parameters = SQLParameters,
                .ProcType = ProcType.SAVE
            }
            ' Same rule as in Get: with row security on, a save without a WebUID is finalised and
            ' returned without writing.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ProcResult
            End If
            
            If WebUID.HasValue Then
                Dim UserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If UserResult.Success = False Then
                    ProcResult.Finalise(CompositeUsername, Nothing, UserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                CompositeUsername = UserResult.Data.Rows(0).Field(Of String)(silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                TaxReturn_BankAccountHasChangeLog = UserResult.Data.Rows(0).Field(Of Boolean)(silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
            

                ' The role check must return rows; a failed or empty result rejects the save
                ' before anything is written.
                Dim RoleSecurityIsFullAccessResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, UserResult.Data.Rows(0).Field(Of Integer)(silos.DBUser_DALSecurity.Fields.USERROLEID))
                If RoleSecurityIsFullAccessResult.Success = False Then
                    ProcResult.Finalise(CompositeUsername, Nothing, RoleSecurityIsFullAccessResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                If GeneralHelpers.IsEmpty(RoleSecurityIsFullAccessResult.Data) Then
                    ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If

                ' Row security must grant edit rights for the given ClientID; a failed or empty
                ' result rejects the save.
                Dim RowSecurityResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If RowSecurityResult.Success = False Then
                    ProcResult.Finalise(CompositeUsername, Nothing, RowSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                If GeneralHelpers.IsEmpty(RowSecurityResult.Data) Then
                    ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If

            End If
            
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim ChangeLog As New ChangeLogHelper(TaxReturnIDIsNotNull, False, False)
                
            Dim TaxReturn_BankAccountResult As CacheItem = Nothing
            
            Dim TaxReturn_BankAccountChangeLog_TaxReturnID As Integer? = Nothing
            Dim TaxReturn_BankAccountChangeLog_USBankYNANswerID As Integer? = Nothing
            Dim TaxReturn_BankAccountChangeLog_USBankAccountNo As String = Nothing
            Dim TaxReturn_BankAccountChangeLog_USBankRoutingNo As String = Nothing
            Dim TaxReturn_BankAccountChangeLog_USBankAccountTypeID As Integer? = Nothing

            If TaxReturn_BankAccountHasChangeLog Then
                ' Reads the currently stored values through Get before saving, so old and new can
                ' be compared. For a new record, or when Get returns no row, the old values stay
                ' Nothing.
                If TaxReturnIDIsNotNull Then
                    TaxReturn_BankAccountResult = RENNONOR.DataLayer.TaxReturn_BankAccount.Get(TaxReturnID, WebUID)
                    If TaxReturn_BankAccountResult.Success = False Then
                        ProcResult.Finalise(Nothing, Nothing, TaxReturn_BankAccountResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ProcResult
                    End If
                    If GeneralHelpers.IsNotEmpty(TaxReturn_BankAccountResult.Data) Then
                        TaxReturn_BankAccountChangeLog_TaxReturnID = TaxReturn_BankAccountResult.Data.Rows(0).Field(Of Integer?)(silos.TaxReturn_BankAccount.Fields.TAXRETURNID)
                        TaxReturn_BankAccountChangeLog_USBankYNANswerID = TaxReturn_BankAccountResult.Data.Rows(0).Field(Of Integer?)(silos.TaxReturn_BankAccount.Fields.USBANKYNANSWERID)
                        TaxReturn_BankAccountChangeLog_USBankAccountNo = TaxReturn_BankAccountResult.Data.Rows(0).Field(Of String)(silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTNO)
                        TaxReturn_BankAccountChangeLog_USBankRoutingNo = TaxReturn_BankAccountResult.Data.Rows(0).Field(Of String)(silos.TaxReturn_BankAccount.Fields.USBANKROUTINGNO)
                        TaxReturn_BankAccountChangeLog_USBankAccountTypeID = TaxReturn_BankAccountResult.Data.Rows(0).Field(Of Integer?)(silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTTYPEID)
                    End If
                End If
                
                ChangeLog.Compare("TaxReturnID", TaxReturnID, TaxReturn_BankAccountChangeLog_TaxReturnID, Nothing, Nothing, False)
                ' For lookup fields, both old and new IDs are turned into display names from the
                ' lookup tables; the ?. yields Nothing when the lookup finds no row.
                ChangeLog.Compare("US Bank Account?", USBankYNANswerID, TaxReturn_BankAccountChangeLog_USBankYNANswerID, If(Not USBankYNANswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USBankYNANswerID, False, WebUID).Data, 0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME)), If(Not TaxReturn_BankAccountChangeLog_USBankYNANswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, TaxReturn_BankAccountChangeLog_USBankYNANswerID, False, WebUID).Data, 0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME)), False)
                ChangeLog.Compare("US Bank Account No", USBankAccountNo, TaxReturn_BankAccountChangeLog_USBankAccountNo, Nothing, Nothing, False)
                ChangeLog.Compare("US Bank Routing No", USBankRoutingNo, TaxReturn_BankAccountChangeLog_USBankRoutingNo, Nothing, Nothing, False)
                ChangeLog.Compare("Bank Account Type", USBankAccountTypeID, TaxReturn_BankAccountChangeLog_USBankAccountTypeID, If(Not USBankAccountTypeID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BankAccountType.Get(USBankAccountTypeID, WebUID).Data, 0)?.Field(Of String)(silos.BankAccountType.Fields.BANKACCOUNTTYPENAME)), If(Not TaxReturn_BankAccountChangeLog_USBankAccountTypeID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.BankAccountType.Get(TaxReturn_BankAccountChangeLog_USBankAccountTypeID, WebUID).Data, 0)?.Field(Of String)(silos.BankAccountType.Fields.BANKACCOUNTTYPENAME)), False)
            End If
            
            Dim Connection As New Connection
            Dim Command As SqlClient.SqlCommand = Nothing
            Dim ExecutionStartTicks As Long = DateTime.Now.Ticks
            Try
                If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
                Command = New SqlClient.SqlCommand With {
                    .Connection = Connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_BankAccount),
                    .CommandText = ProcResult.ProcName
                }
                Command.Parameters.AddRange(SQLParameters.ToArray)
                Command.ExecuteNonQuery()
                ' A null ID coming back is raised as an exception, so the generic handler
                ' finalises the save as failed.
                If Command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New System.Exception("No value was returned for TaxReturnID")
                ProcResult.ReturnValue = DirectCast(Command.Parameters("@TaxReturnID").Value, Integer?)
                ' Outside the web host, records a cache-expiry entry for this procedure.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_BankAccount)
                End If
                ProcResult.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(CompositeUsername, ExecutionStartTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs even when the save failed, so related caches are expired either way.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The change log is written only after a successful save that has differences. The
                ' saved row is re-read by its returned ID to get the display name. The change type
                ' is 2 when an ID was passed in and 1 for a new record.
                If TaxReturn_BankAccountHasChangeLog AndAlso ProcResult.Success AndAlso ChangeLog.HasChanges Then
                    Dim SavedTaxReturn_BankAccountResult = RENNONOR.DataLayer.TaxReturn_BankAccount.Get(ProcResult.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(TaxReturnIDIsNotNull, 2, 1), ChangeLog.ChangeText, ProcResult.ReturnValue, GeneralHelpers.SafeRows(SavedTaxReturn_BankAccountResult.Data, 0)?.Field(Of String)(silos.TaxReturn_BankAccount.Fields.TAXRETURNFULLNAME), Nothing, Nothing, Constants.Enums.DBChangeLogKey.TaxReturn_BankAccount, WebUID, Nothing, Nothing)
                End If
                If Connection IsNot Nothing Then
                    Connection.CloseConn()
                End If
                Connection.Dispose()
            End Try
            
            ' Outcomes are carried in ProcResult through Finalise rather than thrown.
            Return ProcResult
        Finally
            ' Runs on every exit, including the security rejections made before the hourglass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
