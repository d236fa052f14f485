' Reads, saves and deletes TaxInterest rows through stored procedures. Get keeps fetched results
' in a time-expiring in-memory cache. Save and Delete can record field-by-field change-log
' entries. All three methods open a fresh connection from the credentials given to the
' constructor, report their outcome by calling Finalise on the result object rather than throwing,
' and show and hide the DAL hourglass through RENNONOR callbacks. Get and Delete stop at once when
' row security is on and no WebUID is given, and Delete also passes role and row permission checks
' before any database call. After writing, Save and Delete trigger related cache expiry and,
' outside web mode, save a web cache expiry record.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxInterest
    Public Class API

        ''' <summary>
        ''' Server, database, user name and password used to open every connection in this class;
        ''' set once by the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Results held by this instance. Get drops expired entries on every call and appends each
        ''' successful fresh fetch.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxInterest"
        ''' <summary>
        ''' True only when exactly one cached entry has the given CacheItemID, so no match and
        ''' duplicate IDs both give False. CacheItemID is the tick count stamped when Get fetched
        ''' the entry.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns the TaxInterest rows for TaxInterestID, from the cache when a live matching
        ''' entry exists, otherwise fetched with usp_GetTaxInterest and then cached. Failures come
        ''' back as an unsuccessful CacheItem, not as exceptions. Every exit passes through the
        ''' outer Finally, so HideDALHourGlass runs even on the early security returns where
        ''' ShowDALHourGlass was never called.
        ''' </summary>
        Public Function [Get](Optional TaxInterestID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as a blank result carrying the requested ID. It is replaced by a cached entry
            ' when one matches, and the code below tests MasterData to tell which happened.
            Dim item As New CacheItem(TaxInterestID)

            item.ProcName = "usp_GetTaxInterest"
            item.RootName = "TaxInterest"
            item.RootDisplayName = "TaxInterest"

            Dim CompositeUserName As String = Nothing

            ' Stamped on every call, including calls that end at the security check.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' With row security on, a call without a WebUID is finalised with only the last
                ' flag set and returned before the cache or database is touched.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    goto end_of_function
                Else
                    If WebUID IsNot Nothing Then

                        ' Resolves the caller to a composite user name, which Finalise receives
                        ' for every later outcome of this call.
                        Dim userItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                        If Not userItem.Success Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:=userItem.ExtendedErrorMessage)
                            goto end_of_function
                        Else
                            ' Row 0 is read without a row-count check, so a successful user lookup
                            ' is relied on to return at least one row.
                            CompositeUserName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        End If

                    End If
                End If

                ' always delete expired cache entries
                For n = 1 To CacheItemList.Count
                    ' The For bound is evaluated once, so each entry present at the start is taken
                    ' once and put back only if its ExpiryDateTime is still in the future. Entries
                    ' expiring at or before now are dropped. Taking and re-adding is how entries
                    ' are removed, since BlockingCollection has no remove-by-key.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next


                ' try to get cache entries
                For Each cacheEntry In CacheItemList _
                                        .OrderByDescending(Function(entry) entry.ExpiryDateTime)

                    ' Entries are scanned latest expiry first, and the first whose TaxInterestID
                    ' matches wins. Truncated (IsMaxRows) and complete entries pass the same test.
                    ' The cache is keyed on TaxInterestID alone; WebUID only reaches ApplyLinq at
                    ' the end.
                    If cacheEntry.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cacheEntry.TaxInterestID, TaxInterestID) Then
                            item = cacheEntry
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cacheEntry.TaxInterestID, TaxInterestID) Then
                            item = cacheEntry
                            Exit For
                        End If
                    End If
                Next


                ' fetch data if not in cache
                If item.MasterData Is Nothing Then
                    ' Only a fresh, unmatched item has no MasterData here. Its CacheItemID becomes
                    ' the current tick count, the value CacheExists looks up. Timeout, expiry
                    ' minutes and row cap all come from the per-procedure settings for
                    ' usp_GetTaxInterest.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxInterest)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxInterest)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxInterest)

                    Dim connection As New Connection
                    Dim command As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim table As New DataTable

                    ' Start time handed to Finalise on every outcome of the fetch, success or
                    ' failure.
                    Dim startTicks As Long = DateTime.Now.Ticks
                    item.Parameters = item.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an ordinary exception, so the generic catch below
                        ' finalises the item with the connection error.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }

                        command.Parameters.AddRange(item.SQLParameters.ToArray())
                        dataAdapter.SelectCommand = command
                        ' BeginLoadData and EndLoadData bracket Fill so notifications, index
                        ' maintenance and constraint checks are suspended during the bulk load.
                        table.BeginLoadData()
                        dataAdapter.Fill(table)
                        table.EndLoadData()

                        Dim rowCount As Integer = table.Rows.Count

                        ' Rows beyond MaxRows are discarded and the item is flagged. With MaxRows
                        ' 500 and 620 rows returned, the first 500 in procedure order are kept and
                        ' IsMaxRows becomes True. CopyToDataTable throws on an empty sequence, so
                        ' a MaxRows of 0 with any rows returned ends in the generic catch as a
                        ' failure.
                        If rowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            table = table.AsEnumerable().Take(item.MaxRows).CopyToDataTable
                        End If

                        item.MasterData = table

                        ' Added before Finalise, and only when Fill and truncation succeeded, so a
                        ' failed fetch never enters the cache.
                        CacheItemList.Add(item)

                        item.Finalise(CompositeUserName, startTicks)

                    Catch ex As SqlException

                        ' SqlException goes in the fifth Finalise argument and any other exception
                        ' in the fourth, so the two kinds are reported separately.
                        item.Finalise(CompositeUserName, startTicks, , , ex)

                    Catch ex As Exception

                        item.Finalise(CompositeUserName, startTicks, , ex)

                    Finally

                        ' Runs on every path, closing and disposing the connection and adapter
                        ' whether or not the open succeeded.
                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If

                        connection.Dispose()
                        dataAdapter.Dispose()

                    End Try

                    ' A failed fetch is returned as is, skipping the max-rows callback and
                    ' ApplyLinq.
                    If Not item.Success Then goto end_of_function

                End If

                ' Runs for cache hits as well as fresh fetches, so a truncated entry raises the
                ' callback each time it is served.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                ' Cache hits and fresh fetches both leave through ApplyLinq with the caller's
                ' WebUID. The goto exits return the item without it.
                Return item.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

      ' Reached only by goto: a row-security refusal, a failed user lookup or a failed fetch.
      end_of_function:

            Return item

        End Function

        ''' <summary>
        ''' Inserts when TaxInterestID is Nothing and updates otherwise, using usp_SaveTaxInterest,
        ''' and puts the procedure's returned ID in ReturnValue. When RENNONOR.HasChangeLog is set,
        ''' the old row is read first and each field is compared with its new value. A change-log
        ''' entry is then written after a successful save that changed something.
        ''' </summary>
        Public Function Save(TaxInterestID As Integer?, TaxReturnID As Integer?, BankName As String, BankAccountNo As String, CountryID As Integer?, TSJTypeID As Integer?, Form1099YNAnswerID As Integer?, CurrencyID As Integer?, InterestAmt As Decimal?, TaxAmt As Decimal?, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim CompositeUserName As String = Nothing
            ' Nothing marks an insert. The same Nothing goes into the InputOutput parameter, and
            ' the procedure's output supplies the new ID.
            Dim IsInsert As Boolean = TaxInterestID Is Nothing
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput so the procedure can hand back the inserted or updated ID, read
                ' after ExecuteNonQuery.
                Parameters.Add(CreateParameter("TaxInterestID", SqlDbType.Int, ParameterDirection.InputOutput, TaxInterestID))
                Parameters.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Parameters.Add(CreateParameter("BankName", SqlDbType.VarChar, ParameterDirection.Input, BankName))
                Parameters.Add(CreateParameter("BankAccountNo", SqlDbType.VarChar, ParameterDirection.Input, BankAccountNo))
                Parameters.Add(CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
                Parameters.Add(CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                Parameters.Add(CreateParameter("Form1099YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form1099YNAnswerID))
                Parameters.Add(CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                Parameters.Add(CreateParameter("InterestAmt", SqlDbType.Decimal, ParameterDirection.Input, InterestAmt))
                Parameters.Add(CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))

                Dim item = New ProcResult With {
                      .ProcName = "usp_SaveTaxInterest",
                      .RootName = "TaxInterest",
                      .Parameters = Parameters,
                      .ProcType = Enums.ProcType.SAVE
                    }


                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Built even when change logging is off. In that case no Compare is made and
                ' HasChanges is never read.
                Dim changeLogHelper As New ChangeLogHelper(Not IsInsert, False, False)
                Dim existingItem As CacheItem = Nothing
                Dim SaveRelatedlTaxReturnID As Integer? = Nothing
                Dim SaveRelatedlTaxReturnTaxReturnFullName As String = Nothing


                ' Old values stay Nothing on an insert or when the existing row is not found. Each
                ' Compare below then sets the new value against Nothing.
                Dim SaveSaveTaxInterestID As Integer? = Nothing
                Dim SaveSaveTaxReturnID As Integer? = Nothing
                Dim SaveSaveBankName As String = Nothing
                Dim SaveSaveBankAccountNo As String = Nothing
                Dim SaveSaveCountryID As Integer? = Nothing
                Dim SaveSaveTSJTypeID As Integer? = Nothing
                Dim SaveSaveForm1099YNAnswerID As Integer? = Nothing
                Dim SaveSaveCurrencyID As Integer? = Nothing
                Dim SaveSaveInterestAmt As Decimal? = Nothing
                Dim SaveSaveTaxAmt As Decimal? = Nothing

                If HasChangeLog Then

                    If Not IsInsert Then

                        ' Old row read before writing. A failed read aborts the save before any
                        ' connection is opened.
                        existingItem = RENNONOR.DataLayer.TaxInterest.Get(TaxInterestID)

                        If Not existingItem.Success Then
                            item.Finalise(ExtendedErrorMessage:=existingItem.ExtendedErrorMessage)
                            goto end_of_function
                        End If

                        If GeneralHelpers.IsNotEmpty(existingItem.Data) Then

                            SaveSaveTaxInterestID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXINTERESTID)

                            SaveSaveTaxReturnID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            SaveSaveBankName = existingItem.Data.Rows(0).Field(Of String)(Fields.BANKNAME)
                            SaveSaveBankAccountNo = existingItem.Data.Rows(0).Field(Of String)(Fields.BANKACCOUNTNO)
                            SaveSaveCountryID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                            SaveSaveTSJTypeID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                            SaveSaveForm1099YNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FORM1099YNANSWERID)
                            SaveSaveCurrencyID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                            SaveSaveInterestAmt = existingItem.Data.Rows(0).Field(Of Decimal?)(Fields.INTERESTAMT)
                            SaveSaveTaxAmt = existingItem.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)

                        End If

                    End If

                    changeLogHelper.Compare("TaxInterestID", TaxInterestID, SaveSaveTaxInterestID)

                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, SaveSaveTaxReturnID)

                    changeLogHelper.Compare("Bank Name", BankName, SaveSaveBankName)

                    changeLogHelper.Compare("Bank Account No", BankAccountNo, SaveSaveBankAccountNo)

                    ' For lookup fields the display names of both the new and old IDs are fetched,
                    ' so the change text can show names. An ID of Nothing skips its lookup, and
                    ' SafeRows(0)?. yields Nothing when a lookup returns no row.
                    changeLogHelper.Compare("Country", CountryID, SaveSaveCountryID, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(SaveSaveCountryID.HasValue, RENNONOR.DataLayer.Country.Get(SaveSaveCountryID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing))

                    changeLogHelper.Compare("Account Holder", TSJTypeID, SaveSaveTSJTypeID, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(SaveSaveTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(SaveSaveTSJTypeID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))

                    ' YNAnswer.Get takes the ID in its second argument, with Nothing in the first.
                    changeLogHelper.Compare("Form 1099?", Form1099YNAnswerID, SaveSaveForm1099YNAnswerID, If(Form1099YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(Nothing, Form1099YNAnswerID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(SaveSaveForm1099YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(Nothing, SaveSaveForm1099YNAnswerID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))

                    changeLogHelper.Compare("Currency", CurrencyID, SaveSaveCurrencyID, If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), If(SaveSaveCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(SaveSaveCurrencyID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing))

                    changeLogHelper.Compare("Interest Amt", InterestAmt, SaveSaveInterestAmt)

                    changeLogHelper.Compare("Tax Amt", TaxAmt, SaveSaveTaxAmt)

                End If

                Dim connection As New TELRAREL.Common.DAL.Framework.Connection
                Dim command As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxInterest),
                            .CommandText = item.ProcName
                        }

                    command.Parameters.AddRange(Parameters.ToArray())
                    ' Any SQL error surfaces here as SqlException and is finalised below rather
                    ' than rethrown.
                    command.ExecuteNonQuery()

                    ' A DBNull output means the procedure reported no ID. It is turned into a
                    ' failure rather than a ReturnValue of Nothing.
                    If command.Parameters("@TaxInterestID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxInterestID")
                    Else

                        item.ReturnValue = DirectCast(command.Parameters("@TaxInterestID").Value, Integer?)

                    End If

                    ' Outside web mode a web cache expiry record for usp_SaveTaxInterest is saved.
                    ' It is reached only when the write and the ID check succeeded.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxInterest)
                    End If

                    item.Finalise(CompositeUserName, startTicks)

                Catch ex As SqlException

                    item.Finalise(CompositeUserName, startTicks, , , ex)

                Catch ex As Exception

                    item.Finalise(CompositeUserName, startTicks, , ex)

                Finally

                    ' Runs on every outcome, success or failure, and before the saved row is
                    ' re-read for the change log below.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If HasChangeLog Then
                        ' The change log is written only when logging is on, the save succeeded
                        ' and at least one compared field differed.
                        If item.Success Then
                            If changeLogHelper.HasChanges Then

                                ' The saved row is re-read by the returned ID for its full display
                                ' name and parent TaxReturnID. The parent's full name comes from
                                ' TaxReturn_Simple when that ID is present.
                                Dim savedItem As CacheItem = RENNONOR.DataLayer.TaxInterest.Get(item.ReturnValue)
                                SaveRelatedlTaxReturnID = savedItem.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)

                                If SaveRelatedlTaxReturnID.HasValue Then
                                    Dim saveRelatedlTaxReturn = RENNONOR.DataLayer.TaxReturn_Simple.Get(SaveRelatedlTaxReturnID)
                                    SaveRelatedlTaxReturnTaxReturnFullName = saveRelatedlTaxReturn.Data.SafeRows(0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                                End If


                                ' ChangeLogTypeID is 1 after an insert and 2 after an update.
                                RENNONOR.DataLayer.ChangeLog.Save(ChangeLogID:=Nothing,
                                                             ChangeLogTypeID:=If(IsInsert, 1, 2),
                                                             ChangeText:=changeLogHelper.ChangeText,
                                                             ItemID:=item.ReturnValue,
                                                             ItemName:=savedItem.Data.SafeRows(0)?.Field(Of String)(Fields.TAXINTERESTFULLNAME),
                                                             ParentItemID:=SaveRelatedlTaxReturnID,
                                                             ParentItemName:=SaveRelatedlTaxReturnTaxReturnFullName,
                                                             ProcRootID:=Enums.DBChangeLogKey.TaxInterest)
                            End If
                        End If
                    End If

                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If

                    connection.Dispose()

                End Try

        ' Reached by goto only when the pre-save read of the existing row failed. It sits inside
        ' the outer Try, so HideDALHourGlass still runs.
        end_of_function:

                Return item

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one TaxInterest row with usp_DeleteTaxInterest and, when logging applies,
        ''' records the removed values in the change log. With a WebUID, the caller must resolve to
        ''' a user, pass the full-access role check and pass row security for ClientID. Any refusal
        ''' returns the unsuccessful result without a connection being opened.
        ''' </summary>
        Public Function Delete(TaxInterestID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim Parameters As New List(Of SqlParameter)
            Dim CompositeUserName As String = Nothing
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Both are plain inputs. WebUID is sent to the procedure even when it is Nothing.
                Parameters.Add(CreateParameter("TaxInterestID", SqlDbType.Int, ParameterDirection.Input, TaxInterestID))
                Parameters.Add(CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim item = New ProcResult With {
                      .ProcName = "usp_DeleteTaxInterest",
                      .RootName = "TaxInterest",
                      .Parameters = Parameters,
                      .ProcType = Enums.ProcType.DELETE
                    }

                ' Same rule as Get: with row security on, a call without a WebUID stops here.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    goto end_of_function
                Else
                    If WebUID IsNot Nothing Then

                        Dim securityItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                        If Not securityItem.Success Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:=securityItem.ExtendedErrorMessage)
                            goto end_of_function
                        Else
                            CompositeUserName = securityItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                            ' When a WebUID is given, the user's own change-log setting replaces
                            ' RENNONOR.HasChangeLog for this delete.
                            HasChangeLog = securityItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                        End If

                        ' The role check uses the role ID from the same security row read above.
                        ' An empty result is reported as a missing role permission.
                        securityItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                        If Not securityItem.Success Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:=securityItem.ExtendedErrorMessage)
                            goto end_of_function
                        ElseIf GeneralHelpers.IsEmpty(securityItem.Data) Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:="The current user does not have role security permission to edit this data")
                            goto end_of_function
                        End If

                        ' Row security is checked against ClientID for this user. An empty result
                        ' denies the delete.
                        securityItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                        If Not securityItem.Success Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:=securityItem.ExtendedErrorMessage)
                            goto end_of_function
                        ElseIf GeneralHelpers.IsEmpty(securityItem.Data) Then
                            item.Finalise(CompositeUserName, ExtendedErrorMessage:="The current user does not have row security permission to edit this data")
                            goto end_of_function
                        End If

                    End If
                End If

                ' Shown only after the security checks pass, though the outer Finally hides it on
                ' every exit.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim changeLogHelper As New ChangeLogHelper(False, True, False)
                Dim existingItem As CacheItem = Nothing
                Dim SaveRelatedlTaxReturnID As Integer? = Nothing
                Dim SaveRelatedlTaxReturnTaxReturnFullName As String = Nothing


                Dim SaveSaveTaxInterestID As Integer? = Nothing
                Dim SaveSaveTaxReturnID As Integer? = Nothing
                Dim SaveSaveBankName As String = Nothing
                Dim SaveSaveBankAccountNo As String = Nothing
                Dim SaveSaveCountryID As Integer? = Nothing
                Dim SaveSaveTSJTypeID As Integer? = Nothing
                Dim SaveSaveForm1099YNAnswerID As Integer? = Nothing
                Dim SaveSaveCurrencyID As Integer? = Nothing
                Dim SaveSaveInterestAmt As Decimal? = Nothing
                Dim SaveSaveTaxAmt As Decimal? = Nothing

                If HasChangeLog Then

                    ' The old row is read with the caller's WebUID. A failed read cancels the
                    ' delete before any connection is opened.
                    existingItem = RENNONOR.DataLayer.TaxInterest.Get(TaxInterestID, WebUID:=WebUID)

                    If Not existingItem.Success Then
                        item.Finalise(ExtendedErrorMessage:=existingItem.ExtendedErrorMessage)
                        goto end_of_function
                    End If

                    ' The parent TaxReturnID and its full name are captured now, while the row
                    ' still exists, for use in the change-log entry written after the delete.
                    SaveRelatedlTaxReturnID = existingItem.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)

                    If SaveRelatedlTaxReturnID.HasValue Then
                        Dim saveRelatedlTaxReturnResult = RENNONOR.DataLayer.TaxReturn_Simple.Get(SaveRelatedlTaxReturnID, WebUID:=WebUID)
                        SaveRelatedlTaxReturnTaxReturnFullName = saveRelatedlTaxReturnResult.Data.SafeRows(0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If


                    If GeneralHelpers.IsNotEmpty(existingItem.Data) Then
                        SaveSaveTaxInterestID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXINTERESTID)
                        SaveSaveTaxReturnID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        SaveSaveBankName = existingItem.Data.Rows(0).Field(Of String)(Fields.BANKNAME)
                        SaveSaveBankAccountNo = existingItem.Data.Rows(0).Field(Of String)(Fields.BANKACCOUNTNO)
                        SaveSaveCountryID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        SaveSaveTSJTypeID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        SaveSaveForm1099YNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FORM1099YNANSWERID)
                        SaveSaveCurrencyID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        SaveSaveInterestAmt = existingItem.Data.Rows(0).Field(Of Decimal?)(Fields.INTERESTAMT)
                        SaveSaveTaxAmt = existingItem.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)


                        ' Each old value is set against Nothing so the change text records what is
                        ' being removed. Lookup fields also carry the old display name.
                        changeLogHelper.Compare("TaxInterestID", Nothing, SaveSaveTaxInterestID)

                        changeLogHelper.Compare("TaxReturnID", Nothing, SaveSaveTaxReturnID)

                        changeLogHelper.Compare("Bank Name", Nothing, SaveSaveBankName)

                        changeLogHelper.Compare("Bank Account No", Nothing, SaveSaveBankAccountNo)

                        changeLogHelper.Compare("Country", Nothing, SaveSaveCountryID, Nothing, If(SaveSaveCountryID.HasValue, RENNONOR.DataLayer.Country.Get(SaveSaveCountryID, WebUID:=WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing))

                        changeLogHelper.Compare("Account Holder", Nothing, SaveSaveTSJTypeID, Nothing, If(SaveSaveTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(SaveSaveTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))

                        changeLogHelper.Compare("Form 1099?", Nothing, SaveSaveForm1099YNAnswerID, Nothing, If(SaveSaveForm1099YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, SaveSaveForm1099YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))

                        changeLogHelper.Compare("Currency", Nothing, SaveSaveCurrencyID, Nothing, If(SaveSaveCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(SaveSaveCurrencyID, webUID:=WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing))

                        changeLogHelper.Compare("Interest Amt", Nothing, SaveSaveInterestAmt)

                        changeLogHelper.Compare("Tax Amt", Nothing, SaveSaveTaxAmt)

                    End If

                End If

                Dim connection As New TELRAREL.Common.DAL.Framework.Connection
                Dim command As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxInterest),
                            .CommandText = item.ProcName
                        }

                    command.Parameters.AddRange(Parameters.ToArray())
                    command.ExecuteNonQuery()

                    ' Same web-cache expiry as Save, reached only after the delete executed
                    ' without error.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxInterest)

                    ' Written inside the same Try after the delete, and only when the old row was
                    ' found. An exception from ChangeLog.Save is therefore reported as a failure
                    ' of this call, even though the delete has already run.
                    If HasChangeLog Then
                        If GeneralHelpers.IsNotEmpty(existingItem.Data) Then
                            RENNONOR.DataLayer.ChangeLog.Save(ChangeLogID:=Nothing,
                                                         ChangeLogTypeID:=Enums.ChangeLogType.D,
                                                         ChangeText:=changeLogHelper.ChangeText,
                                                         ItemID:=SaveSaveTaxInterestID,
                                                         ItemName:=existingItem.Data.Rows(0).Field(Of String)(Fields.TAXINTERESTFULLNAME),
                                                         ParentItemID:=SaveRelatedlTaxReturnID,
                                                         ParentItemName:=SaveRelatedlTaxReturnTaxReturnFullName,
                                                         ProcRootID:=Enums.DBChangeLogKey.TaxInterest, WebUID:=WebUID)
                        End If
                    End If

                    item.Finalise(CompositeUserName, startTicks)

                Catch ex As SqlException

                    item.Finalise(CompositeUserName, startTicks, , , ex)

                Catch ex As Exception

                    item.Finalise(CompositeUserName, startTicks, , ex)

                Finally

                    ' Runs on every outcome, including failed deletes.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If

                    connection.Dispose()

                End Try

        ' Reached by goto from the security and pre-read checks, which return before any
        ' connection is opened.
        end_of_function:

                Return item

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

End Namespace
