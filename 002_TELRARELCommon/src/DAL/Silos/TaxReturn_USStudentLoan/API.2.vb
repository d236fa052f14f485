' Reads and saves the US student loan answer of a tax return through two stored procedures.
' Fetched results are kept in an in-memory list that every call on this instance shares. Get
' purges expired entries and reuses the matching entry with the latest expiry; otherwise it runs
' the read procedure, caps the rows and caches the table, and it returns a per-user copy built by
' CacheItem.ApplyLinq. Save checks the caller's user, role and row permissions, snapshots the
' stored record through Get when change logging is on, runs the save procedure, reads back the
' identifier and logs any differences.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USStudentLoan
    Public Class API

        ''' <summary>
        ''' Server, database and login used for every connection that Get and Save open; set once by
        ''' the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cache shared by every Get on this instance; the thread-safe collection lets concurrent
        ''' calls take and re-add items during the purge.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USStudentLoan"

        ''' <summary>
        ''' True only when exactly one cached item carries the id, so no match and a duplicated ID
        ''' both give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).ToList.Count = 1
            End Get
        End Property

#Region "TaxReturn_USStudentLoan Procs"

        ''' <summary>
        ''' TaxReturnID, Nothing included, is both the cache key and the only procedure parameter;
        ''' WebUID only picks the acting user and the row filter applied to the returned copy.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                               Optional ByVal WebUID As Integer? = Nothing) As CacheItem
            Dim cache_item As CacheItem
            ' A new item has no MasterData, and that empty state is what later marks a cache miss
            ' when no cached item replaces it.
            Dim ql_cache_item As New CacheItem(TaxReturnID)
            With ql_cache_item
                .ProcName = "usp_GetTaxReturn_USStudentLoan"
                .RootName = "TaxReturn_USStudentLoan"
                .RootDisplayName = "TDO"
            End With
            ' Stays Nothing when no WebUID is given, so the result is finalised without a user
            ' name.
            Dim ql_be_User As String = Nothing
            ' Updated on every call, including calls answered from the cache.
            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()
            Try

                'Row Security Check
                If Helpers.RENNONOR.IsRowSecurity Then
                    'No Row Security Checks needed in this procedure
                End If

                'Column Security Check

                'No Column Security Checks needed in this procedure

                If WebUID IsNot Nothing Then
                    ' Resolves WebUID to the acting user; if the lookup fails, its message is
                    ' returned at once and the cache is neither purged nor read.
                    Dim ql_cache_results As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                    If ql_cache_results.Success = False Then
                        ql_cache_item.Finalise(ql_be_User, Nothing, ql_cache_results.ExtendedErrorMessage)
                        Return ql_cache_item
                    End If
                    ' Only the first row is read; the composite user name is what Finalise records
                    ' for this call.
                    ql_be_User = ql_cache_results.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Purge  
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now() Then CacheItemList.Add(taken)
                Next

                ' Sorted by latest expiry first, so when several cached items match, the one with
                ' the latest ExpiryDateTime is reused.
                For Each cache_item In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' Both branches apply the same TaxReturnID test, so an item trimmed at MaxRows
                    ' is reused just like a complete one.
                    If cache_item.IsMaxRows Then
                        If Helpers.GeneralHelpers.ExactMatch(cache_item.TaxReturnID, TaxReturnID) Then
                            ql_cache_item = cache_item
                            Exit For
                        End If
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(cache_item.TaxReturnID, TaxReturnID) Then
                            ql_cache_item = cache_item
                            Exit For
                        End If
                    End If
                Next

                ' Still Nothing means no cached item matched and the procedure must run.
                If ql_cache_item.MasterData Is Nothing Then

                    With ql_cache_item
                        ' The current time in ticks becomes the ID that CacheExists looks up.
                        .CacheItemID = Date.Now().Ticks()
                        ' Timeout, expiry minutes and row limit are read from the data layer
                        ' settings for this procedure on every miss, so a changed setting applies
                        ' to the next fetch.
                        .QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.ProcLogID.TaxReturn_USStudentLoan_Get)
                        .CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.ProcLogID.TaxReturn_USStudentLoan_Get)
                        .MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(DAL.Constants.Enums.ProcLogID.TaxReturn_USStudentLoan_Get)
                    End With

                    Dim ql_connection As New DAL.Framework.Connection()
                    Dim ql_sql_command As SqlCommand
                    Dim ql_sql_dataadapter As New SqlDataAdapter()
                    Dim ql_output_data_table As New DataTable()
                    Dim ql_start_ticks As Long = Date.Now().Ticks()

                    ' SQLParameters builds a fresh list on each read, so the list kept in
                    ' Parameters and the one added to the command hold different SqlParameter
                    ' objects; a SqlParameter cannot sit in two commands' collections at once.
                    ql_cache_item.Parameters = ql_cache_item.SQLParameters

                    Try

                        ' The hourglass is shown only on a cache miss but hidden in the outer
                        ' Finally on every path.
                        If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()

                        With ql_connection
                            ' A failed open becomes an exception, so the general Catch below
                            ' records ConnectionError on the item.
                            If .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                                Throw New Exception(ql_connection.ConnectionError)
                            End If
                        End With

                        ql_sql_command = New SqlCommand() With {
                            .Connection = ql_connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ql_cache_item.QueryTimeout,
                            .CommandText = ql_cache_item.ProcName
                            }

                        ql_sql_command.Parameters.AddRange(ql_cache_item.SQLParameters.ToArray())
                        ql_sql_dataadapter.SelectCommand = ql_sql_command

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill adds rows, and EndLoadData restores them.
                        ql_output_data_table.BeginLoadData()
                        ql_sql_dataadapter.Fill(ql_output_data_table)
                        ql_output_data_table.EndLoadData()

                        ' With MaxRows 500 and 520 rows returned, the first 500 are kept and
                        ' IsMaxRows is set; exactly 500 rows keeps them all and leaves IsMaxRows
                        ' False.
                        If ql_output_data_table.Rows.Count > ql_cache_item.MaxRows Then
                            ql_cache_item.IsMaxRows = True
                            ql_output_data_table = (From row In ql_output_data_table Take ql_cache_item.MaxRows).CopyToDataTable()
                        End If

                        ql_cache_item.MasterData = ql_output_data_table
                        ' The item is added only after MasterData is set, so an exception during
                        ' the fetch leaves nothing in the cache for later calls to reuse.
                        CacheItemList.Add(ql_cache_item)
                        ql_cache_item.Finalise(ql_be_User, ql_start_ticks)

                    Catch sql_exception As SqlException
                        ' SQL errors go to Finalise in the fifth slot and other exceptions in the
                        ' fourth; either way the item comes back with its error.
                        ql_cache_item.Finalise(ql_be_User, ql_start_ticks, , , sql_exception)
                    Catch ex As Exception
                        ql_cache_item.Finalise(ql_be_User, ql_start_ticks, , ex)
                    Finally
                        ' Runs on success and failure alike, releasing the connection and adapter
                        ' before Success is checked.
                        If ql_connection IsNot Nothing Then ql_connection.CloseConn()
                        ql_connection.Dispose()
                        ql_sql_dataadapter.Dispose()
                    End Try

                    ' A failed fetch is returned as it is, skipping the row-limit hook and
                    ' ApplyLinq.
                    If ql_cache_item.Success = False Then
                        Return ql_cache_item
                    End If

                End If

                If ql_cache_item.IsMaxRows Then
                    ' Optional host callback for a trimmed result; it fires for cache hits as well
                    ' as fresh fetches.
                    If Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then Helpers.RENNONOR.HandleDALIsMaxRows(ql_cache_item)
                End If

                ' ApplyLinq builds a new item with its own table, so callers never hold the cached
                ' instance or its MasterData.
                Return ql_cache_item.ApplyLinq(WebUID)

            Finally
                ' Runs after every return above, early ones included.
                If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
            End Try

        End Function

        ''' <summary>
        ''' The procedure's TaxReturnID output becomes ReturnValue; whether TaxReturnID was supplied
        ''' decides the change-log type (2 when given, 1 when Nothing). ClientID only feeds the row
        ''' security check.
        ''' </summary>
        Public Function Save(ByVal TaxReturnID As Integer?,
                             ByVal USStudentLoanYNAnswerID As Integer?,
                             ByVal WebUID As Integer?,
                             Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

            Dim ql_parameters As New List(Of SqlParameter)
            Dim ql_be_User As String = Nothing
            Dim ql_has_identifier As Boolean = TaxReturnID IsNot Nothing
            ' Global change-log switch, replaced by the acting user's own HASCHANGELOG flag when
            ' WebUID is given.
            Dim ql_has_change_log As Boolean = Helpers.RENNONOR.HasChangeLog

            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()

            Try

                ' InputOutput so that the procedure can hand back the identifier, which is read
                ' after ExecuteNonQuery.
                ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("USStudentLoanYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USStudentLoanYNAnswerID))

                Dim ql_results = New DAL.Framework.ProcResult() With {
                    .ProcName = "usp_SaveTaxReturn_USStudentLoan",
                    .RootName = "TaxReturn_USStudentLoan",
                    .Parameters = ql_parameters,
                    .ProcType = DAL.Constants.Enums.ProcType.SAVE
                }

                'Row Security Check
                If Helpers.RENNONOR.IsRowSecurity Then
                    If WebUID Is Nothing Then
                        ' With row security on, a call without WebUID is finalised with its last
                        ' flag set and returned before any lookup or write.
                        ql_results.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return ql_results
                    End If
                End If

                'Column Security Check

                'No Column Security Checks needed in this procedure

                If WebUID IsNot Nothing Then

                    Dim ql_current_user As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

                    If ql_current_user.Success = False Then
                        ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage)
                        Return ql_results
                    End If

                    ql_be_User = ql_current_user.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' This per-user flag overrides the global setting read above.
                    ql_has_change_log = ql_current_user.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check; an empty result refuses the save with a message instead of an
                    ' exception.
                    ql_current_user = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.[Get](561, ql_current_user.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    If ql_current_user.Success = False Then
                        ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage)
                        Return ql_results
                    End If

                    If Helpers.GeneralHelpers.IsEmpty(ql_current_user.Data) Then
                        ql_results.Finalise(ql_be_User, Nothing, "The current user does not have role security permission to edit this data")
                        Return ql_results
                    End If

                    ' Row check for the supplied ClientID; an empty result refuses the save the
                    ' same way.
                    ql_current_user = Helpers.RENNONOR.DataLayer.RowSecurity.[Get](ClientID, WebUID, True)

                    If ql_current_user.Success = False Then
                        ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage)
                        Return ql_results
                    End If

                    If Helpers.GeneralHelpers.IsEmpty(ql_current_user.Data) Then
                        ql_results.Finalise(ql_be_User, Nothing, "The current user does not have row security permission to edit this data")
                        Return ql_results
                    End If

                End If

                ' Shown before the change-log reads and the save, and hidden in the outer Finally.
                If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()

                ' Gathers the old-versus-new differences; it is told whether an existing record is
                ' being updated.
                Dim ql_changelog As New Helpers.ChangeLogHelper(ql_has_identifier)

                Dim ql_cache_result As DAL.Framework.CacheItem
                ' These hold the record as it stood before the save and stay Nothing when logging
                ' is off, no TaxReturnID was given or the read finds no row.
                Dim TaxReturnID_from_TaxReturn_USStudentLoan As Integer? = Nothing
                Dim USStudentLoanYNAnswerID_from_TaxReturn_USStudentLoan As Integer? = Nothing
                Dim TaxReturnID_from_TaxReturn As Integer? = Nothing
                Dim TaxReturnTypeID_from_TaxReturn As Integer? = Nothing
                Dim TaxYear_from_TaxReturn As Integer? = Nothing
                Dim TaxReturnStatusID_from_TaxReturn As Integer? = Nothing
                Dim HasTaxReturnFile_USStudentLoan_from_TaxReturn_USStudentLoanExpense_works_0 As Boolean? = Nothing
                Dim IsNotValidNationality_from_TaxReturn_USStudentLoanExpense_works_0 As Boolean? = Nothing
                Dim TaxReturnStatusID_IsFinal_from_TaxReturn_USStudentLoanExpense_works_0 As Boolean? = Nothing
                Dim WinScreenID_from_TaxReturn_USStudentLoanExpense_works_0 As Integer? = Nothing
                Dim TaxReturnStatusID_IsNotOpen_from_TaxReturn_USStudentLoanExpense_works_0 As Boolean? = Nothing

                If ql_has_change_log Then

                    If ql_has_identifier Then

                        ' The snapshot goes through this silo's Get, so it may come from the cache
                        ' and is filtered for WebUID.
                        ql_cache_result = Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.Get(TaxReturnID, WebUID)

                        If ql_cache_result.Success = False Then
                            ql_results.Finalise(Nothing, Nothing, ql_cache_result.ExtendedErrorMessage)
                            Return ql_results
                        End If

                        If Helpers.GeneralHelpers.IsNotEmpty(ql_cache_result.Data) Then
                            ' Only the first row is used; TaxReturnID_from_TaxReturn reads the
                            ' same column and is later passed to the change log with
                            ' TaxYear_from_TaxReturn.
                            TaxReturnID_from_TaxReturn_USStudentLoan = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            USStudentLoanYNAnswerID_from_TaxReturn_USStudentLoan = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.USSTUDENTLOANYNANSWERID)
                            TaxReturnID_from_TaxReturn = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            TaxReturnTypeID_from_TaxReturn = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNTYPEID)
                            TaxYear_from_TaxReturn = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.TAXYEAR)
                            TaxReturnStatusID_from_TaxReturn = ql_cache_result.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.TAXRETURNSTATUSID)
                            HasTaxReturnFile_USStudentLoan_from_TaxReturn_USStudentLoanExpense_works_0 = ql_cache_result.Data.Rows(0).Field(Of Boolean?)(Fields.HASTAXRETURNFILE_USSTUDENTLOAN)
                            IsNotValidNationality_from_TaxReturn_USStudentLoanExpense_works_0 = ql_cache_result.Data.Rows(0).Field(Of Boolean?)(Fields.ISNOTVALIDNATIONALITY)
                            TaxReturnStatusID_IsFinal_from_TaxReturn_USStudentLoanExpense_works_0 = ql_cache_result.Data.Rows(0).Field(Of Boolean?)(Fields.TAXRETURNSTATUSID_ISFINAL)
                            WinScreenID_from_TaxReturn_USStudentLoanExpense_works_0 = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.WINSCREENID)
                            TaxReturnStatusID_IsNotOpen_from_TaxReturn_USStudentLoanExpense_works_0 = ql_cache_result.Data.Rows(0).Field(Of Boolean?)(Fields.TAXRETURNSTATUSID_ISNOTOPEN)
                        End If

                    End If

                    ql_changelog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnID_from_TaxReturn_USStudentLoan, , , False)
                    ' Each answer ID is compared with its old value along with the matching
                    ' YNAnswer names; SafeRows(0)?. gives Nothing when a lookup finds no row, so
                    ' an unknown ID is logged without a name.
                    ql_changelog.Compare(Of Integer?)("Student Loan?", USStudentLoanYNAnswerID, USStudentLoanYNAnswerID_from_TaxReturn_USStudentLoan, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](, USStudentLoanYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Helpers.RENNONOR.DataLayer.YNAnswer.[Get](, USStudentLoanYNAnswerID_from_TaxReturn_USStudentLoan, , WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), False)

                End If

                Dim ql_connection As New DAL.Framework.Connection()

                With ql_connection

                    Dim ql_start_ticks = Date.Now().Ticks()

                    Try

                        If .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(ql_connection.ConnectionError)
                        End If

                        Dim ql_sql_command = New SqlCommand() With {.Connection = ql_connection.Conn,
                                                                      .CommandType = CommandType.StoredProcedure,
                                                                      .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.ProcLogID.TaxReturn_USStudentLoan_Save),
                                                                      .CommandText = ql_results.ProcName}

                        ql_sql_command.Parameters.AddRange(ql_parameters.ToArray)

                        ' The output parameter is only filled once ExecuteNonQuery has run.
                        ql_sql_command.ExecuteNonQuery()

                        ' A DBNull identifier is turned into an exception so the save is reported
                        ' as failed; the lookup by "@TaxReturnID" depends on the name
                        ' CreateParameter gave the parameter.
                        If ql_sql_command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

                        ql_results.ReturnValue = CType(ql_sql_command.Parameters("@TaxReturnID").Value, Integer?)

                        ' Outside the web host, records through DBWebCacheExpiry that this
                        ' procedure changed data.
                        If Helpers.RENNONOR.IsWeb = False Then
                            Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(ProcLogID:=DAL.Constants.Enums.ProcLogID.TaxReturn_USStudentLoan_Save)
                        End If

                        ql_results.Finalise(ql_be_User, ql_start_ticks)

                    Catch sql_exception As SqlException
                        ql_results.Finalise(ql_be_User, ql_start_ticks, , , sql_exception)
                    Catch ex As Exception
                        ql_results.Finalise(ql_be_User, ql_start_ticks, , ex)
                    Finally

                        ' Called whether the save succeeded or failed, and before the re-read
                        ' below.
                        CacheExpiry.ExpireSaveRelatedCache()

                        ' Logged only when logging is on, the save succeeded and Compare found a
                        ' difference; the saved record is read again by its returned ID to get
                        ' TAXRETURNFULLNAME.
                        If ql_has_change_log AndAlso ql_results.Success AndAlso ql_changelog.HasChanges Then
                            Dim ql_record_details As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.Get(ql_results.ReturnValue, WebUID)
                            Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(ql_has_identifier, 2, 1), ql_changelog.ChangeText, ql_results.ReturnValue, ql_record_details.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), TaxReturnID_from_TaxReturn, TaxYear_from_TaxReturn, 9299, WebUID)
                        End If

                        ' The connection is closed and disposed after the change-log step on every
                        ' path.
                        If .Conn IsNot Nothing Then .CloseConn()
                        .Dispose()

                    End Try

                End With

                ' Save and connection errors come back inside the result; exceptions raised before
                ' the inner Try still propagate.
                Return ql_results

            Finally
                If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
            End Try

        End Function

#End Region

    End Class
End Namespace
