' Reads and saves a tax return's last-tax-file-year record through two stored procedures, and
' keeps read results in a cache that belongs to each instance. Get removes expired cache entries
' and reuses the newest remaining entry whose TaxReturnID matches exactly. Otherwise it runs the
' read procedure, cuts the result to the configured row limit and caches it. Save checks the web
' user, role security and row security, and can build a change log from the current values read
' through Get before it writes. It then runs the save procedure and expires related caches. Both
' methods open their connection from the credentials given to the constructor and invoke the
' hide-hourglass callback on each return.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports sss = TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_LastTaxFileYear

    ''' <summary>
    ''' Each instance owns its own cache list, so cached rows are shared only among calls made on
    ''' the same API object.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Server, database, user name and password used by both Get and Save to open their
        ''' connections.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' BlockingCollection's default backing store is a FIFO queue, and the expiry sweep in Get
        ''' relies on that order to visit each entry once.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_LastTaxFileYear"

        ''' <summary>
        ''' True only when exactly one cached entry carries this CacheItemID; zero matches and two
        ''' or more matches both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Both arguments are optional. TaxReturnID is the value matched against cached entries,
        ''' while WebUID drives the row security check, the UpdatedBy name and the final ApplyLinq
        ''' call.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Const PROCNAME As String = "usp_GetTaxReturn_LastTaxFileYear"
            Const ROOTDISPLAYNAME As String = "TDO"
            Const ROOTNAME As String = "TaxReturn_LastTaxFileYear"

            ' Starts as an empty item for this TaxReturnID. A matching cached entry replaces it,
            ' and the database is queried only if its MasterData is still Nothing.
            Dim item = New CacheItem(TaxReturnID) With {.ProcName = PROCNAME, .RootName = ROOTNAME, .RootDisplayName = ROOTDISPLAYNAME}
            Dim updatedBy As String = Nothing
            ' Recorded before any check, so even a rejected call updates the last activity time.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'BEGIN ROW SECURITY EARLY EXIT CHECKS
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on, a read without a WebUID is finalised with its last
                    ' flag set to True and returned without touching the cache or the database.
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                'LOAD UpdatedBy from WebUser if Web
                If WebUID.HasValue Then
                    Dim dbWebUserCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not dbWebUserCacheItem.Success Then
                        item.Finalise(updatedBy, Nothing, dbWebUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If

                    ' The first row of the user lookup supplies the composite user name that is
                    ' stamped onto the item when it is finalised.
                    updatedBy = dbWebUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'REMOVE ALL ITEMS THAT HAVE PAST EXPIRY DATETIME
                For n = 1 To CacheItemList.Count
                    ' Count is read once, so each entry present at the start is taken from the
                    ' front once and added back at the end only if it has not expired. For
                    ' example, three entries with one expired leave two after the sweep.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Entries are ordered by newest expiry first, so when several share a TaxReturnID
                ' the latest cached one wins. Both branches below match on an exact TaxReturnID
                ' comparison.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(cached As CacheItem) cached.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            item = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            item = cachedItem
                            Exit For
                        End If
                    End If
                Next

                'GET UNCACHED DATA FROM STORED PROCEDURE
                If item.MasterData Is Nothing Then
                    ' The tick count becomes the new entry's CacheItemID, which is the key the
                    ' CacheExists indexer looks up.
                    item.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache expiry minutes and row limit are read from per-procedure
                    ' settings keyed by the enum, and only when a fresh query is made.
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_LastTaxFileYear)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_LastTaxFileYear)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_LastTaxFileYear)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' The ticks at query start are handed to Finalise in the success case and in
                    ' both failure cases.
                    Dim startTick As Long = DateTime.Now.Ticks

                    item.Parameters = item.SQLParameters
                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception, so the general catch below
                        ' finalises the item with the connection error text.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        'BUILD COMMAND AND EXECUTE STORED PROCEDURE
                        cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = item.QueryTimeout,
                                .CommandText = item.ProcName
                            }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Rows past the limit are dropped and the item is flagged. For example, a
                        ' MaxRows of 500 with 612 rows returned keeps the first 500 and sets
                        ' IsMaxRows.
                        If dt.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = (From row As DataRow In dt.AsEnumerable Take item.MaxRows).CopyToDataTable
                        End If

                        'UPDATE ITEM AND STORE IN CACHE
                        item.MasterData = dt
                        ' Reached only after a successful fill, so a failed query never enters the
                        ' cache.
                        Me.CacheItemList.Add(item)

                        item.Finalise(updatedBy, startTick)
                    Catch ex As SqlException
                        item.Finalise(updatedBy, startTick, Nothing, Nothing, ex)
                    Catch ex As Exception
                        item.Finalise(updatedBy, startTick, Nothing, ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    'CHECK RESULTS OF QUERY AND HANDLE ERRORS
                    If Not item.Success Then
                        ' A failed query returns here, before the max-rows handler and ApplyLinq
                        ' run.
                        Return item
                    End If
                End If

                'HANDLE MAX ROW EVENT (IF SET)
                If item.IsMaxRows Then
                    ' Fires for both fresh and cached truncated results, because IsMaxRows stays
                    ' set on the cached entry.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                'APPLY LINQ STATEMENT
                Return item.ApplyLinq(WebUID)

            Finally
                ' Runs on each return path, including early exits and cache hits, where
                ' ShowDALHourGlass was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' A missing TaxReturnID means an insert. The procedure reports the resulting ID through
        ''' the InputOutput TaxReturnID parameter, which becomes ReturnValue. ClientID is used only
        ''' in the row security check.
        ''' </summary>
        Public Function Save(TaxReturnID As Int32?, LastTaxFileYearTypeID As Int32?, TaxFileByID As Int32?, LastTaxFileYearText As String, WebUID As Int32?, Optional ClientID As Int32? = Nothing) As ProcResult
            Const PROCNAME As String = "usp_SaveTaxReturn_LastTaxFileYear"
            Const ROOTNAME As String = "TaxReturn_LastTaxFileYear"

            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim item As ProcResult
            Dim updatedBy As String = Nothing
            Dim isNew As Boolean = Not TaxReturnID.HasValue
            ' Starts from the global change-log setting, which a web caller's own HASCHANGELOG
            ' flag replaces below.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' Add the parameters to the stored procedure based on the method parameters

                parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, TaxReturnID))
                parameters.Add(ParameterHelper.CreateParameter("LastTaxFileYearTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, LastTaxFileYearTypeID))
                parameters.Add(ParameterHelper.CreateParameter("TaxFileByID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxFileByID))
                parameters.Add(ParameterHelper.CreateParameter("LastTaxFileYearText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, LastTaxFileYearText))
                parameters.Add(ParameterHelper.CreateParameter("WebUID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, WebUID))

                'Set the Proc Name
                item = New ProcResult With {
                    .ProcName = PROCNAME,
                    .RootName = ROOTNAME,
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                '       ROW SECURITY
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' A save without a WebUID under row security stops here, finalised with its
                    ' last flag set to True, before any database work.
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                ' GENERATE CHANGELOG
                Dim changeLog As ChangeLogHelper
                Dim oldItem As CacheItem = Nothing
                Dim itemLastTaxFileYearTypeID As Int32? = Nothing
                Dim itemLastTaxReturnPreparedByID As Int32? = Nothing
                Dim itemTaxFileByID As Int32? = Nothing
                Dim itemTaxFileByNotes As String = Nothing
                Dim itemTaxReturnID As Int32? = Nothing
                Dim itemLastTaxFileYearText As String = Nothing

                'WEB CHECKS
                If WebUID.HasValue Then
                    Dim dbWebUserCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbWebUserCacheItem.Success Then
                        item.Finalise(Nothing, Nothing, dbWebUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If
                    updatedBy = dbWebUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = dbWebUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'ROLE SECURITY - Passing Client Page ID to check if the user has Full Access  
                    dbWebUserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbWebUserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not dbWebUserCacheItem.Success Then
                        item.Finalise(updatedBy, Nothing, dbWebUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If

                    ' An empty result from the full-access lookup means the user's role lacks full
                    ' access, so the save is refused with a role security message.
                    If GeneralHelpers.IsEmpty(dbWebUserCacheItem.Data) Then
                        item.Finalise(updatedBy, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return item
                    End If

                    'ROW SECURITY
                    dbWebUserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    ' The row security lookup for ClientID and WebUID must both succeed and return
                    ' rows; otherwise the save is refused before anything is written.
                    If Not dbWebUserCacheItem.Success Then
                        item.Finalise(updatedBy, Nothing, dbWebUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If

                    If GeneralHelpers.IsEmpty(dbWebUserCacheItem.Data) Then
                        item.Finalise(updatedBy, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return item
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Built even when change logging is off; its first argument is True when an
                ' existing record is being updated.
                changeLog = New ChangeLogHelper(Not isNew, False, False)

                If hasChangeLog Then

                    If Not isNew Then
                        ' Old values must be read before the save procedure runs, because
                        ' afterwards the row already holds the new values. This read goes through
                        ' Get, so it may return a cached entry.
                        oldItem = RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.Get(TaxReturnID, WebUID)
                        If Not oldItem.Success Then
                            item.Finalise(Nothing, Nothing, oldItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return item
                        End If

                        If GeneralHelpers.IsNotEmpty(oldItem.Data) Then
                            itemTaxReturnID = oldItem.Data.Rows(0).Field(Of Int32?)(Fields.TAXRETURNID)
                            itemLastTaxFileYearTypeID = oldItem.Data.Rows(0).Field(Of Int32?)(Fields.LASTTAXFILEYEARTYPEID)
                            itemTaxFileByID = oldItem.Data.Rows(0).Field(Of Int32?)(Fields.TAXFILEBYID)
                            itemLastTaxFileYearText = oldItem.Data.Rows(0).Field(Of String)(Fields.LASTTAXFILEYEARTEXT)
                        End If
                    End If
                    changeLog.Compare("TaxReturnID", TaxReturnID, itemTaxReturnID, Nothing, Nothing, False)
                    ' Besides the raw IDs, each ID comparison gets the display names looked up for
                    ' the new and the old ID, with Nothing used when that ID is absent.
                    changeLog.Compare("Last Tax File Year", LastTaxFileYearTypeID, itemLastTaxFileYearTypeID,
                                      If(LastTaxFileYearTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.LastTaxFileYearType.Get(LastTaxFileYearTypeID, WebUID).Data, 0)?.Field(Of String)(sss.LastTaxFileYearType.Fields.LASTTAXFILEYEARTYPENAME), Nothing),
                                      If(itemLastTaxFileYearTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.LastTaxFileYearType.Get(itemLastTaxFileYearTypeID, WebUID).Data, 0)?.Field(Of String)(sss.LastTaxFileYearType.Fields.LASTTAXFILEYEARTYPENAME), Nothing),
                                      False)
                    changeLog.Compare("Last Tax Return Prepared By", TaxFileByID, itemTaxFileByID,
                                      If(TaxFileByID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxFileBy.Get(TaxFileByID, Nothing, WebUID).Data, 0)?.Field(Of String)(sss.TaxFileBy.Fields.TAXFILEBYNAME), Nothing),
                                      If(itemTaxFileByID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxFileBy.Get(itemTaxFileByID, Nothing, WebUID).Data, 0)?.Field(Of String)(sss.TaxFileBy.Fields.TAXFILEBYNAME), Nothing),
                                      False)
                    changeLog.Compare("Last Tax Return Notes", LastTaxFileYearText, itemLastTaxFileYearText, Nothing, Nothing, False)
                End If

                ' Dim conn To the SQL Connection class
                Dim conn As New Connection
                ' Dim cmd As to the SQL Command object
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                ' Dim startTick As to the current time in Ticks - used to later find out how long the stored prod took to execute
                Dim startTick As Long = DateTime.Now.Ticks

                'NOW WE ARE READY TO PROCEED WITH THE STORED PROCEDURE
                Try
                    ' Open the Connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Build the SQL Command
                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_LastTaxFileYear),
                    .CommandText = item.ProcName
                }
                    ' And add the parameters that we loaded at the start
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Execute the Stored Procedure
                    cmd.ExecuteNonQuery()

                    ' A null output ID is treated as a failure and raised, so the general catch
                    ' finalises the item with this message.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If

                    ' Update the Id value to match that new record we just inserted / updated
                    item.ReturnValue = CType(cmd.Parameters("@TaxReturnID").Value, Int32?)

                    If Not RENNONOR.IsWeb Then
                        ' Outside the web, the save also records a cache-expiry entry for this
                        ' procedure.
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_LastTaxFileYear)
                    End If

                    ' Set Success to 1 (successful)
                    item.Finalise(updatedBy, startTick)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    item.Finalise(updatedBy, startTick, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(updatedBy, startTick, Nothing, ex)
                Finally
                    ' Related caches are expired whether the save succeeded or failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If hasChangeLog AndAlso item.Success AndAlso changeLog.HasChanges Then
                        ' The saved record is read again by its returned ID to get the full name
                        ' stored with the change log entry. The entry type passed is 1 for an
                        ' insert and 2 for an update.
                        Dim returnItem As CacheItem = RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.Get(item.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isNew, 1, 2), changeLog.ChangeText, item.ReturnValue, GeneralHelpers.SafeRows(returnItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                      itemLastTaxReturnPreparedByID, itemTaxFileByNotes, Enums.DBChangeLogKey.TaxReturn_LastTaxFileYear, WebUID, Nothing, Nothing)
                    End If

                    ' Cleanup and remove the connection object
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' Errors from the procedure are caught and recorded in the item by Finalise rather
                ' than thrown to the caller.
                Return item

            Finally
                ' Hides the hourglass on each return, including the security early exits that
                ' happen before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
    End Class

End Namespace
