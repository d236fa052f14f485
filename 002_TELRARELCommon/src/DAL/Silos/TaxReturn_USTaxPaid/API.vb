' Reads and saves the US tax paid answers of a tax return (US, IRS and US state) through two
' stored procedures. An in-memory cache holds fetched results and is shared by every call on the
' instance. Get refuses calls without WebUID under row security, purges expired entries and reuses
' the matching item with the latest expiry. Otherwise it fetches, caps and caches a fresh table,
' and in both cases it returns the cached item's ApplyLinq copy. Save checks user, role and row
' permissions, snapshots the stored answers through Get when logging is on, calls the save
' procedure, reads back TaxReturnID and logs the differences.
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxReturn_USTaxPaid
Public Class API

    ''' <summary>
    ''' Connection details used by every Get and Save; set once by the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials) 
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cache shared by all Get calls on this instance; the concurrent collection lets calls take
    ''' and re-add items while others read.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_USTaxPaid"

    ''' <summary>
    ''' True only when exactly one cached item has this id; a duplicated ID gives False just as no
    ''' match does.
    ''' </summary>
    Public ReadOnly Property CacheExists(Byval id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#Region "TaxReturn_USTaxPaid Procs"

    ''' <summary>
    ''' TaxReturnID, Nothing included, is the cache key and the procedure parameter; WebUID selects
    ''' the acting user and what ApplyLinq leaves in the result.
    ''' </summary>
    Public Function [Get](optional ByVal TaxReturnID As Integer? = Nothing, _
                           optional ByVal WebUID As Integer? = Nothing) As CacheItem

    Dim cache_item As CacheItem
    ' Starts without MasterData, which later marks a cache miss unless a cached item replaces it.
    Dim ql_cache_item As New CacheItem(TaxReturnID)
    With ql_cache_item
        .ProcName = "usp_GetTaxReturn_USTaxPaid"
        .RootName = "TaxReturn_USTaxPaid"
        .RootDisplayName = "TDO"
    End With

    ' Remains Nothing when no WebUID is supplied.
    Dim ql_be_User As String = Nothing


    Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()
    Try

        'Row Security Check
        
        If Helpers.RENNONOR.IsRowSecurity Then

            ' Under row security a call without WebUID is finalised with its last flag set and
            ' returned before the cache is touched.
            If WebUID Is Nothing Then
                ql_cache_item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ql_cache_item
            End If

         End If


        If WebUID IsNot Nothing Then
            ' If the user lookup fails, its message is returned and the cache is left as it is.
            Dim ql_cache_results As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

            If ql_cache_results.Success = False Then
                ql_cache_item.Finalise(ql_be_User, Nothing, ql_cache_results.ExtendedErrorMessage, Nothing, Nothing, False)
                Return ql_cache_item
            End If

            ql_be_User = ql_cache_results.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        'Purge  
        For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now() Then CacheItemList.Add(taken)
        Next

        ' Latest expiry first, so the first match is the one with the latest ExpiryDateTime.
        For Each cache_item In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
            ' Both branches run the same TaxReturnID test, so trimmed and complete items are
            ' reused alike.
            If cache_item.IsMaxRows Then
                If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cache_item.TaxReturnID,TaxReturnID)  Then
                    ql_cache_item = cache_item
                    Exit For
                End If
            Else
                If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cache_item.TaxReturnID,TaxReturnID)  Then
                    ql_cache_item = cache_item
                    Exit For
                End If
            End If
        Next

        ' No match found, so the procedure runs and the result is cached.
        If ql_cache_item.MasterData Is Nothing Then

            With ql_cache_item
                ' Tick-based ID that CacheExists can later find.
                .CacheItemID = Date.Now().Ticks()
                ' Per-procedure settings are read from the data layer on each miss.
                .QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.ProcLogID.TaxReturn_USTaxPaid_Get)
                .CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.ProcLogID.TaxReturn_USTaxPaid_Get)
                .MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(DAL.Constants.Enums.ProcLogID.TaxReturn_USTaxPaid_Get)
            End With

            Dim ql_connection As New DAL.Framework.Connection()
            Dim ql_sql_command As SqlCommand
            Dim ql_sql_dataadapter As New SqlDataAdapter()
            Dim ql_output_data_table As New DataTable()
            Dim ql_start_ticks As Long = Date.Now().Ticks()

            ' SQLParameters returns a new list each time, so the command below gets its own
            ' parameter objects, separate from those kept in Parameters.
            ql_cache_item.Parameters = ql_cache_item.SQLParameters

            Try

                ' Shown only when the database is queried; the outer Finally hides it on every
                ' path.
                If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()

                With ql_connection
                    ' A failed open is thrown so the general Catch records ConnectionError.
                    If .OpenConn(_appDbCredentials.Server,_appDbCredentials.Database,_appDbCredentials.UserName,_appDbCredentials.Password) = False Then
                        Throw New Exception(ql_connection.ConnectionError)
                    End If
                End With

                ql_sql_command = New SqlCommand() With {.Connection = ql_connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ql_cache_item.QueryTimeout, .CommandText = ql_cache_item.ProcName}
                ql_sql_command.Parameters.AddRange(ql_cache_item.SQLParameters.ToArray())
                ql_sql_dataadapter.SelectCommand = ql_sql_command

                ' Notifications, index upkeep and constraint checks are paused while Fill loads
                ' rows.
                ql_output_data_table.BeginLoadData()
                ql_sql_dataadapter.Fill(ql_output_data_table)
                ql_output_data_table.EndLoadData()

                ' With MaxRows 1000 and 1200 rows, the first 1000 are kept and IsMaxRows is set;
                ' 1000 rows or fewer are kept whole.
                If ql_output_data_table.Rows.Count > ql_cache_item.MaxRows Then
                    ql_cache_item.IsMaxRows = True
                    ql_output_data_table = (From row In ql_output_data_table Take ql_cache_item.MaxRows).CopyToDataTable()
                End If

                ql_cache_item.MasterData = ql_output_data_table
                ' Cached only once MasterData is filled, so a failed fetch is never reused.
                CacheItemList.Add(ql_cache_item)
                ql_cache_item.Finalise(ql_be_User, ql_start_ticks, Nothing, Nothing, Nothing, False)

            Catch sql_exception As SqlException
                ' SqlException is passed in the fifth Finalise slot, other exceptions in the
                ' fourth.
                ql_cache_item.Finalise(ql_be_User, ql_start_ticks, Nothing, Nothing, sql_exception, False)
            Catch ex As Exception
                ql_cache_item.Finalise(ql_be_User, ql_start_ticks, Nothing, ex, Nothing, False)
            Finally
                ' Connection and adapter are released before the result is checked, whatever
                ' happened.
                If ql_connection IsNot Nothing Then ql_connection.CloseConn()
                ql_connection.Dispose()
                ql_sql_dataadapter.Dispose()
            End Try

            ' A failed fetch is returned without the row-limit hook or ApplyLinq.
            If ql_cache_item.Success = False Then
                Return ql_cache_item
            End If

        End If

        If ql_cache_item.IsMaxRows Then
            ' The host callback sees trimmed results from the cache as well as from fresh fetches.
            If Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then Helpers.RENNONOR.HandleDALIsMaxRows(ql_cache_item)
        End If

        ' The caller gets a new item from ApplyLinq, not the cached one.
        Return ql_cache_item.ApplyLinq(WebUID)

    Finally
        ' Runs after every return in this method.
        If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
    End Try

    End Function

    ''' <summary>
    ''' Saves three answers for one tax return; the TaxReturnID output becomes ReturnValue and
    ''' ClientID is used only for the row security check.
    ''' </summary>
    Public Function Save(
                          ByVal TaxReturnID As Integer? _
                        , ByVal USTaxYNAnswerID As Integer? _
                        , ByVal IRSYNAnswerID As Integer? _
                        , ByVal USStateTaxYNAnswerID As Integer? _
                        , ByVal WebUID As Integer?,optional ByVal ClientID As Integer? = nothing) As DAL.Framework.ProcResult

        Dim ql_parameters As New List(Of SqlParameter)
        Dim ql_be_User As String = Nothing
        ' Decides the change-log type below: 2 when a TaxReturnID was given, 1 when it was
        ' Nothing.
        Dim ql_has_identifier As Boolean = TaxReturnID IsNot Nothing
        ' Global switch, replaced by the user's HASCHANGELOG flag when WebUID is given.
        Dim ql_has_change_log As Boolean = Helpers.RENNONOR.HasChangeLog

        Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()

        Try

            ' InputOutput so that the procedure can return the identifier; WebUID is also sent to
            ' this procedure as an input.
            ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("USTaxYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USTaxYNAnswerID))
            ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("IRSYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSYNAnswerID))
            ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("USStateTaxYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USStateTaxYNAnswerID))
            ql_parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim ql_results = New DAL.Framework.ProcResult() With {.ProcName = "usp_SaveTaxReturn_USTaxPaid" _
                                                                    , .RootName = "TaxReturn_USTaxPaid",
                                                        .Parameters = ql_parameters,
                                                        .ProcType = DAL.Constants.Enums.ProcType.SAVE
                                                        }
                    
           If Helpers.RENNONOR.IsRowSecurity Then
            If WebUID Is Nothing Then
                ' With row security on, no WebUID means the call ends here with the last flag set
                ' and nothing is written.
                ql_results.Finalise(Nothing, Nothing,Nothing, Nothing, Nothing, True)
                Return ql_results
            End If
         End If
                    
         If WebUID IsNot Nothing Then

            Dim ql_current_user as DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

            If ql_current_user.Success = False Then    
                ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage, Nothing, Nothing, False)
                Return ql_results
            End If

            ql_be_User =  ql_current_user.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' Per-user flag overriding the global setting.
            ql_has_change_log = ql_current_user.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

            ' An empty role result refuses the save with a message, not an exception.
            ql_current_user = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561,ql_current_user.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

            If ql_current_user.Success = False Then
                ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage, Nothing, Nothing, False)
                Return ql_results
            End If

            If Helpers.GeneralHelpers.IsEmpty(ql_current_user.Data) Then
                ql_results.Finalise(ql_be_User, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                Return ql_results
            End If

            ' Row check for ClientID; an empty result refuses the save too.
            ql_current_user = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID,WebUID,True,False)

            If ql_current_user.Success = False Then
                ql_results.Finalise(ql_be_User, Nothing, ql_current_user.ExtendedErrorMessage, Nothing, Nothing, False)
                Return ql_results
            End If

            If Helpers.GeneralHelpers.IsEmpty(ql_current_user.Data) Then
                ql_results.Finalise(ql_be_User, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                Return ql_results
            End If

         End If

         ' Hidden again in the outer Finally.
         If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()

         ' Collects the differences between the new and the stored values.
         Dim ql_changelog As New TELRAREL.Common.DAL.Helpers.ChangeLogHelper(ql_has_identifier, False, False)

        Dim ql_cache_result As CacheItem = Nothing
        Dim ParentID_from_TAXRETURN_USTAXPAID As Integer? = Nothing
        Dim ParentName_from_TAXRETURN_USTAXPAID As String = Nothing
        ' Stored values before the save; they stay Nothing when logging is off, no TaxReturnID was
        ' given or no row is found.
        Dim TAXRETURNID_from_TAXRETURN_USTAXPAID As Integer? = Nothing
            Dim USTAXYNANSWERID_from_TAXRETURN_USTAXPAID As Integer? = Nothing
            Dim IRSYNANSWERID_from_TAXRETURN_USTAXPAID As Integer? = Nothing
            Dim USSTATETAXYNANSWERID_from_TAXRETURN_USTAXPAID As Integer? = Nothing

        If ql_has_change_log Then

            If ql_has_identifier Then
              ' Read through this silo's Get, so the snapshot may come from the cache and is
              ' filtered for WebUID.
              ql_cache_result = Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.Get(TaxReturnID ,WebUID)
              
              If ql_cache_result.Success = False Then
                ql_results.Finalise(Nothing,Nothing, ql_cache_result.ExtendedErrorMessage, Nothing, Nothing, False)
                Return ql_results
              End If

              If Helpers.GeneralHelpers.IsNotEmpty(ql_cache_result.Data)  Then
                 ' Only the first returned row is used.
                 TAXRETURNID_from_TAXRETURN_USTAXPAID = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                  USTAXYNANSWERID_from_TAXRETURN_USTAXPAID = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.USTAXYNANSWERID)
                  IRSYNANSWERID_from_TAXRETURN_USTAXPAID = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.IRSYNANSWERID)
                  USSTATETAXYNANSWERID_from_TAXRETURN_USTAXPAID = ql_cache_result.Data.Rows(0).Field(Of Integer?)(Fields.USSTATETAXYNANSWERID)
                End If

            End If

               
            ql_changelog.Compare(Of Integer?)("TaxReturnID",TaxReturnID,TAXRETURNID_from_TAXRETURN_USTAXPAID,Nothing,Nothing,False)
                      ' Each YNAnswer lookup runs only for a non-Nothing ID, and SafeRows(0)?.
                      ' gives Nothing when the lookup has no row, so either case is logged without
                      ' a display name.
                      ql_changelog.Compare(Of Integer?)("US Tax Paid?",USTaxYNAnswerID,USTAXYNANSWERID_from_TAXRETURN_USTAXPAID,If(USTaxYNAnswerID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,USTaxYNAnswerID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),If(USTAXYNANSWERID_from_TAXRETURN_USTAXPAID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,USTAXYNANSWERID_from_TAXRETURN_USTAXPAID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),False)
                    ql_changelog.Compare(Of Integer?)("IRS Tax Paid?",IRSYNAnswerID,IRSYNANSWERID_from_TAXRETURN_USTAXPAID,If(IRSYNAnswerID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,IRSYNAnswerID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),If(IRSYNANSWERID_from_TAXRETURN_USTAXPAID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,IRSYNANSWERID_from_TAXRETURN_USTAXPAID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),False)
                    ql_changelog.Compare(Of Integer?)("US State Tax Paid?",USStateTaxYNAnswerID,USSTATETAXYNANSWERID_from_TAXRETURN_USTAXPAID,If(USStateTaxYNAnswerID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,USStateTaxYNAnswerID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),If(USSTATETAXYNANSWERID_from_TAXRETURN_USTAXPAID IsNot Nothing, Helpers.RENNONOR.DataLayer.YNAnswer.[Get](False,USSTATETAXYNANSWERID_from_TAXRETURN_USTAXPAID,False,WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),False)
        End If

        Dim ql_connection As New DAL.Framework.Connection()

        With ql_connection

            Dim ql_start_ticks = Date.Now().Ticks()

            Try

                If .OpenConn(_appDbCredentials.Server,_appDbCredentials.Database,_appDbCredentials.UserName,_appDbCredentials.Password) = False Then
                    Throw New Exception(ql_connection.ConnectionError)
                End If

                Dim ql_sql_command = New SqlCommand() With {.Connection = ql_connection.Conn _
                    , .CommandType = CommandType.StoredProcedure _
                    , .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.ProcLogID.TaxReturn_USTaxPaid_Save) _
                    , .CommandText = ql_results.ProcName}

                ql_sql_command.Parameters.AddRange(ql_parameters.ToArray)

                ' Only after execution does the output parameter hold the identifier.
                ql_sql_command.ExecuteNonQuery()

                ' A DBNull identifier becomes an exception, so the save is reported as failed; the
                ' "@TaxReturnID" lookup depends on the name CreateParameter produced.
                If ql_sql_command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

                ql_results.ReturnValue = CType(ql_sql_command.Parameters("@TaxReturnID").Value, Integer?)

                
                ' Outside the web host, records the change for this procedure through
                ' DBWebCacheExpiry.
                If Helpers.RENNONOR.IsWeb = False Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(DAL.Constants.Enums.ProcLogID.TaxReturn_USTaxPaid_Save)

                ql_results.Finalise(ql_be_User, ql_start_ticks, Nothing, Nothing, Nothing, False)

            Catch sql_exception As SqlException
                ql_results.Finalise(ql_be_User, ql_start_ticks, Nothing, Nothing, sql_exception, False)
            Catch ex As Exception
                ql_results.Finalise(ql_be_User, ql_start_ticks, Nothing, ex, Nothing, False)
            Finally

                    ' Runs whether the save succeeded or not, before the change-log re-read.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Logged only after a successful save with differences; the record is read
                    ' again by ReturnValue to supply TAXRETURNFULLNAME.
                    If ql_has_change_log AndAlso ql_results.Success AndAlso ql_changelog.HasChanges Then
                        Dim ql_record_details As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.Get(ql_results.ReturnValue,WebUID)
                        Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(ql_has_identifier, 2, 1), ql_changelog.ChangeText,ql_results.ReturnValue,ql_record_details.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),ParentID_from_TAXRETURN_USTAXPAID,ParentName_from_TAXRETURN_USTAXPAID, Constants.Enums.DBChangeLogKey.TaxReturn_USTaxPaid, WebUID, Nothing, Nothing)
                    End If


                    ' Closed and disposed on every path, after the change-log step.
                    If ql_connection IsNot Nothing Then .CloseConn()
                    .Dispose()

            End Try

        End With

        ' Save and connection errors are reported inside the result; exceptions before the inner
        ' Try still propagate.
        Return ql_results

    Finally
        If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
    End Try

    End Function

#End Region

End Class
End Namespace
