' Reads and saves the ISA details of a tax return through stored procedures, keeping read results
' in an in-memory cache. Get checks the caller's security and drops expired entries. It then
' reuses the latest-expiring entry for the same TaxReturnID, or runs the read procedure and caches
' the capped result, and returns a row-security-filtered copy made by CacheItem.ApplyLinq. Save
' checks role and row security and can build a change log by comparing the new values with the row
' that Get returns. It then runs the save procedure, reads back TaxReturnID and expires related
' caches. Both methods wrap their work in the RENNONOR hourglass callbacks.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_ISA

    Public Class API

#Region "Declarations & Properties"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Thread-safe store shared by every call on this instance. Get prunes it with TryTake and
        ''' Add and appends new results to it.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_ISA"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this id. If duplicates exist, the
                ' result is False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "New"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            MyBase.New()
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Get"

        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            Dim newCacheItem As New CacheItem(TaxReturnID)
            newCacheItem.ProcName = "usp_GetTaxReturn_ISA"
            newCacheItem.RootName = "TaxReturn_ISA"
            newCacheItem.RootDisplayName = "TDO"

            Dim _dbuser_composite_username As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' Under row security, a call with no WebUID returns an empty item finalised with
                ' its last flag set. No cache lookup or query happens.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    newCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return newCacheItem
                End If

                If WebUID.HasValue Then
                    Dim rsDBUser_dalsecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not rsDBUser_dalsecurity.Success Then
                        newCacheItem.Finalise(_dbuser_composite_username, Nothing, rsDBUser_dalsecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return newCacheItem
                    Else
                        ' The composite user name is read from the first security row and is
                        ' passed to every later Finalise call.
                        _dbuser_composite_username = rsDBUser_dalsecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' The loop runs once per item counted at the start. Each item is taken out and
                ' re-added only if it has not yet expired. For example, with three items of which
                ' one is expired, two remain after the loop.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Items are scanned latest expiry first. The first item whose TaxReturnID exactly
                ' matches the request (both Nothing counts as a match under ExactMatch) replaces
                ' the new item, and the search stops.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows _
                        AndAlso GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        newCacheItem = cachedItem
                        Exit For
                    ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was found, because cached
                ' items always had their table assigned before being added.
                If newCacheItem.MasterData Is Nothing Then

                    'Populate the new CacheItem with the retrieved master data
                    newCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' The tick count gives the item an id that the default CacheExists property
                    ' looks up. Timeout, expiry and row cap all come from per-procedure settings.
                    newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_ISA)
                    newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_ISA)
                    newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_ISA)

                    Dim sqlConn As New Framework.Connection
                    Dim sqlComm As SqlClient.SqlCommand
                    Dim daMaster As New SqlClient.SqlDataAdapter
                    Dim dtMaster As New DataTable

                    Dim queryStart As Long = DateTime.Now.Ticks
                    ' Parameters keeps its own parameter list for Finalise and reporting. The
                    ' command below gets a separate list from a second read of SQLParameters.
                    newCacheItem.Parameters = newCacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open the database connection
                        If Not sqlConn.OpenConn(_appDbCredentials.Server,
                                                _appDbCredentials.Database,
                                                _appDbCredentials.UserName,
                                                _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)

                        'Instantiate the command
                        sqlComm = New SqlClient.SqlCommand With {
                            .Connection = sqlConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = newCacheItem.QueryTimeout,
                            .CommandText = newCacheItem.ProcName}

                        'Add in the parameters
                        sqlComm.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        'Execute the procedure against the adapter and fill the table
                        daMaster.SelectCommand = sqlComm
                        dtMaster.BeginLoadData()
                        daMaster.Fill(dtMaster)
                        dtMaster.EndLoadData()

                        Dim currRowCount As Integer = dtMaster.Rows.Count
                        ' Results larger than the cap are cut to the first MaxRows rows and
                        ' flagged. For example, with MaxRows 500 and 620 rows returned, IsMaxRows
                        ' becomes True and rows 1 to 500 are kept.
                        If currRowCount > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dtMaster = dtMaster.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If

                        'Assign the dataset
                        newCacheItem.MasterData = dtMaster

                        'Add item to the cache
                        CacheItemList.Add(newCacheItem)

                        'Finalise
                        newCacheItem.Finalise(_dbuser_composite_username, queryStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        'Finalise
                        newCacheItem.Finalise(_dbuser_composite_username, queryStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        'Finalise
                        newCacheItem.Finalise(_dbuser_composite_username, queryStart, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released before the result is checked.
                        sqlConn?.CloseConn()
                        sqlConn?.Dispose()
                        daMaster?.Dispose()
                    End Try

                    ' A failed read is returned as is, without the cache being updated and without
                    ' the ApplyLinq filtering.
                    If Not newCacheItem.Success Then
                        Return newCacheItem
                    End If

                End If

                ' The max-rows callback fires for both fresh and cached truncated results.
                If newCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                ' The caller always receives a copy, so per-user filtering never alters the cached
                ' table.
                Return newCacheItem.ApplyLinq(WebUID)

            Finally
                ' This outer Finally runs on every exit, including the early returns taken before
                ' the hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' ClientID is used only for the row-security check; it is not sent to the save procedure.
        ''' </summary>
        Public Function Save(ByVal TaxReturnID As Integer?, ByVal ISAYNAnswerID As Integer?, ByVal ISATypeID As Integer?, ByVal ISANotes As String, ByVal WebUID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As Framework.ProcResult

            Dim params As New List(Of SqlClient.SqlParameter)
            Dim _dbuser_composite_username As String = Nothing
            Dim _isInsert As Boolean = TaxReturnID.HasValue
            Dim _hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' TaxReturnID is InputOutput because the procedure writes back the ID that is read
                ' after execution.
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                params.Add(Helpers.ParameterHelper.CreateParameter("ISAYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ISAYNAnswerID))
                params.Add(Helpers.ParameterHelper.CreateParameter("ISATypeID", SqlDbType.Int, ParameterDirection.Input, ISATypeID))
                params.Add(Helpers.ParameterHelper.CreateParameter("ISANotes", SqlDbType.VarChar, ParameterDirection.Input, ISANotes))
                params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim result As New Framework.ProcResult
                result.ProcName = "usp_SaveTaxReturn_ISA"
                result.RootName = "TaxReturn_ISA"
                result.Parameters = params
                result.ProcType = Enums.ProcType.SAVE

                'Ensure that we have a valid user
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Same guard as in Get: under row security, a call with no WebUID is finalised
                    ' with its last flag set and nothing is saved.
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim rsDBUser_dalsecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not rsDBUser_dalsecurity.Success Then
                        result.Finalise(_dbuser_composite_username, Nothing, rsDBUser_dalsecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    _dbuser_composite_username = rsDBUser_dalsecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own change-log setting replaces the global RENNONOR.HasChangeLog
                    ' default read above.
                    _hasChangeLog = rsDBUser_dalsecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' A successful but empty result means the user's role lacks full access and
                    ' stops the save.
                    rsDBUser_dalsecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, rsDBUser_dalsecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not rsDBUser_dalsecurity.Success Then
                        result.Finalise(_dbuser_composite_username, Nothing, rsDBUser_dalsecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf rsDBUser_dalsecurity.Data.IsEmpty Then
                        result.Finalise(_dbuser_composite_username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    ' Row security is checked for the given ClientID (possibly Nothing) with the
                    ' flag arguments set differently from the read in ApplyLinq. An empty result
                    ' blocks the save.
                    rsDBUser_dalsecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not rsDBUser_dalsecurity.Success Then
                        result.Finalise(_dbuser_composite_username, Nothing, rsDBUser_dalsecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    ElseIf rsDBUser_dalsecurity.Data.IsEmpty Then
                        result.Finalise(_dbuser_composite_username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cl As New Helpers.ChangeLogHelper(_isInsert, False, False)

                Dim dbRequest As CacheItem = Nothing
                Dim cl_ParentID As Integer? = Nothing
                Dim cl_ParentName As String = Nothing

                Dim db_TaxReturnID As Integer? = Nothing
                Dim db_ISAYNANSWERID As Integer? = Nothing
                Dim db_ISATYPEID As Integer? = Nothing
                Dim db_ISANOTES As String = Nothing

                If _hasChangeLog Then
                    ' The stored row is fetched only when TaxReturnID was supplied. Otherwise
                    ' every db_ value stays Nothing, so each supplied value is compared against
                    ' Nothing.
                    If _isInsert Then
                        dbRequest = RENNONOR.DataLayer.TaxReturn_ISA.Get(TaxReturnID, WebUID)
                        If Not dbRequest.Success Then
                            result.Finalise(Nothing, Nothing, dbRequest.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        ElseIf dbRequest.Data.IsNotEmpty Then
                            db_TaxReturnID = dbRequest.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            db_ISAYNANSWERID = dbRequest.Data.Rows(0).Field(Of Integer?)(Fields.ISAYNANSWERID)
                            db_ISATYPEID = dbRequest.Data.Rows(0).Field(Of Integer?)(Fields.ISATYPEID)
                            db_ISANOTES = dbRequest.Data.Rows(0).Field(Of String)(Fields.ISANOTES)
                        End If
                    End If
                    cl.Compare("TaxReturnID", TaxReturnID, db_TaxReturnID, Nothing, Nothing, False)
                    ' For the two lookup fields, both the new ID and the stored ID are resolved to
                    ' display names through their lookup reads, so the change text can show names
                    ' as well as IDs. A missing ID or an empty lookup gives Nothing.
                    cl.Compare("Individual Savings Account (ISA)?", ISAYNAnswerID, db_ISAYNANSWERID,
                               If(ISAYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ISAYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                               If(db_ISAYNANSWERID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, db_ISAYNANSWERID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                               False)
                    cl.Compare("ISA Type", ISATypeID, db_ISATYPEID,
                               If(ISATypeID.HasValue, RENNONOR.DataLayer.ISAType.Get(ISATypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(ISAType.Fields.ISATYPENAME), Nothing),
                               If(db_ISATYPEID.HasValue, RENNONOR.DataLayer.ISAType.Get(db_ISATYPEID, WebUID).Data.SafeRows(0)?.Field(Of String)(ISAType.Fields.ISATYPENAME), Nothing),
                               False)
                    cl.Compare("ISA Notes", ISANotes, db_ISANOTES, Nothing, Nothing, False)
                End If

                Dim sqlConn As New Framework.Connection
                Dim sqlComm As SqlClient.SqlCommand
                Dim queryStart As Long = DateTime.Now.Ticks
                Try
                    'Open the database connection
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConn.ConnectionError)

                    sqlComm = New SqlClient.SqlCommand
                    sqlComm.Connection = sqlConn.Conn
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_ISA)
                    sqlComm.CommandText = result.ProcName

                    'Add in the parameters
                    sqlComm.Parameters.AddRange(params.ToArray)

                    'Execute the procedure
                    sqlComm.ExecuteNonQuery()

                    ' The output parameter is found under the name @TaxReturnID. A DBNull value is
                    ' treated as a failure and lands in the general exception handler.
                    If sqlComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        result.ReturnValue = sqlComm.Parameters("@TaxReturnID").Value
                    End If

                    ' The web-cache expiry record is saved only when not running as web.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_ISA)

                    'Finalise
                    result.Finalise(_dbuser_composite_username, queryStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    'Finalise
                    result.Finalise(_dbuser_composite_username, queryStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    'Finalise
                    result.Finalise(_dbuser_composite_username, queryStart, Nothing, ex, Nothing, False)
                Finally
                    'Expire the related cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Related caches are expired in this Finally even when the save failed. The
                    ' change log is written only after a successful save that changed something.
                    ' The saved row is re-read to obtain TAXRETURNFULLNAME for the log entry.
                    If _hasChangeLog AndAlso result.Success AndAlso cl.HasChanges Then
                        Dim savedItem As CacheItem = RENNONOR.DataLayer.TaxReturn_ISA.Get(result.ReturnValue, WebUID)
                        ' The second argument is 2 when _isInsert is True and 1 otherwise.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(_isInsert, 2, 1), cl.ChangeText, result.ReturnValue, savedItem.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), cl_ParentID, cl_ParentName, Enums.DBChangeLogKey.TaxReturn_ISA, WebUID, Nothing, Nothing)
                    End If

                    sqlConn?.CloseConn()
                    sqlConn?.Dispose()
                End Try

                Return result

            Finally
                ' Hides the hourglass on every exit path, including early returns made before it
                ' was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
