' Reads and saves one tax return's non-US capital gain (non-property) answer through stored
' procedures, with an in-memory cache and user, role and row security checks. Get validates the
' caller and purges expired entries from the shared CacheItemList. It then reuses the entry with
' the latest expiry whose TaxReturnID matches, or fills and caches a new one from the database,
' and returns ApplyLinq's result for the WebUID. Save checks user, role and row access and builds
' a change log against the record read before saving. It then runs the save procedure, expires
' related caches and writes the log when values changed. Both report database and security
' failures through Finalise on the object they return.
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent

Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers

Imports System.ComponentModel
Imports System.Data.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty


Namespace DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty


    Public Class API

#Region " CacheName, _appDbCredentials and the constructor "

        ''' <summary>
        ''' Shared by every Get on this instance. An entry stays until a later Get finds it past its
        ''' ExpiryDateTime. BlockingCollection lets concurrent callers TryTake and Add safely.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_NonUSCapitalGainNonProperty"

        ''' <summary>
        ''' Supplies server, database and login for every connection opened by Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Other Functions"

        ''' <summary>
        ''' Will return true or false to indicate whether a CacheItem exists for the given CacheItemID
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts entries with this ID and is True only when exactly one exists. IDs come
                ' from Date.Now.Ticks, so a duplicate would need two fetches in the same tick.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region


#Region " Get "

        ''' <summary>
        ''' Returns a cache item by trying the following:
        ''' 1) Get the data from cache IF cache is active and it is not expired and it exists with matching parameters.
        ''' 2) Get the data from the database, add or update the cache if cache is active, and return the cache.
        ''' </summary>
        ''' <returns>A CacheItem</returns>
        ''' <remarks></remarks>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' If the user is configured to have row security, then enforce row security here
            Dim UserName As String = Nothing
            ' Starts as an empty item carrying the requested TaxReturnID. It remains the result
            ' only if no cached entry matches, which the later MasterData Is Nothing check
            ' detects.
            Dim cacheItem As New CacheItem(TaxReturnID)

            cacheItem.ProcName = "usp_GetTaxReturn_NonUSCapitalGainNonProperty"
            cacheItem.RootName = "TaxReturn_NonUSCapitalGainNonProperty"
            cacheItem.RootDisplayName = "TDO"

            ' Recorded before any check, so even rejected calls count as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without a WebUID is finalised with the last flag
                ' set. It returns before any cache or database access.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItem
                End If

                ' Get the UserName for onward logging.
                If WebUID.HasValue Then
                    Dim cacheItemTemp = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                    If Not cacheItemTemp.Success Then
                        cacheItem.Finalise(UserName, Nothing, cacheItemTemp.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItem
                    End If
                    ' Relies on the user lookup returning at least one row; only the first row's
                    ' composite name is used for logging.
                    UserName = cacheItemTemp.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Purge any cache items that are past their ExpiryDateTime
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The default ConcurrentQueue backing makes TryTake remove from the front and
                    ' Add append at the back, so Count passes visit each entry once. Unexpired
                    ' entries go back and expired ones are dropped. For example, at 10:00, entries
                    ' expiring 10:05, 09:55 and 10:20 leave two.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Get the most recently fetched cache item with matching parameters.
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)

                    ' Check for matching filter criteria
                    If item.IsMaxRows Then
                        ' Both branches accept an entry only when ExactMatch holds for
                        ' TaxReturnID, so a truncated (IsMaxRows) entry is reused under the same
                        ' rule as a complete one.
                        If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                        cacheItem = item
                        Exit For
                    Else
                        If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Cache item not found
                If cacheItem.MasterData Is Nothing Then

                    ' Add the unique sequential CacheItemID
                    cacheItem.CacheItemID = Date.Now.Ticks

                    ' Get the query timeout, cache expiry and maximum rows
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_NonUSCapitalGainNonProperty)
                    ' The timeout, expiry and row cap are read per procedure from the data layer
                    ' on every cache miss.
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_NonUSCapitalGainNonProperty)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_NonUSCapitalGainNonProperty)

                    ' Get the data
                    Dim Connection As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim DataAdapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim FetchDateTimeTicks As Long = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only on a cache miss, but the outer Finally hides
                        ' it on every exit.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Connect to the database.
                        If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an exception, so the generic catch below
                            ' finalises the item with the connection's error text.
                            Throw New Exception(Connection.ConnectionError)
                        End If

                        ' Execute the query.
                        cmd = New SqlCommand With {.Connection = Connection.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                        DataAdapter.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill runs; EndLoadData restores them.
                        dt.BeginLoadData()
                        DataAdapter.Fill(dt)
                        dt.EndLoadData()

                        ' Set IsMaxRows dependent on whether the maxRows value has been reached and whether any Linq will be applied.
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                            ' IsMaxRows is set. With MaxRows 0, any returned row leaves Take
                            ' empty, so CopyToDataTable throws into the generic catch.
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
                        End If

                        ' Add a cache item
                        cacheItem.MasterData = dt
                        ' Only reached after Fill succeeds, so failed fetches are never cached.
                        ' The cached table is unfiltered and shared across users; per-user
                        ' filtering happens later in ApplyLinq.
                        CacheItemList.Add(cacheItem)

                        ' Finalise the cache item
                        cacheItem.Finalise(UserName, FetchDateTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException

                        ' SQL errors go into their own Finalise argument, separate from other
                        ' exceptions.
                        cacheItem.Finalise(UserName, FetchDateTimeTicks, Nothing, Nothing, sqlex, False)

                    Catch ex As Exception

                        cacheItem.Finalise(UserName, FetchDateTimeTicks, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs on success and on failure, so the connection and adapter are
                        ' released either way.
                        If Connection IsNot Nothing Then Connection.CloseConn()
                        Connection.Dispose()
                        DataAdapter.Dispose()

                    End Try

                    ' A failed fetch is returned as is, skipping max-rows handling and ApplyLinq.
                    If Not cacheItem.Success Then Return cacheItem

                End If


                ' Fires for cache hits as well as fresh fetches, so the caller learns about
                ' truncation every time it receives that data.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' return the results of Linq.
                Return cacheItem.ApplyLinq(WebUID)


            Finally

                ' Runs on every return path of Get, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region " Save "

        ''' <summary>
        ''' Calls a SAVE stored procedure to insert/update a table row
        ''' </summary>
        ''' <returns>An ProcResult</returns>
        ''' <remarks></remarks>
        Public Function Save(TaxReturnID As Integer?,
                             NonUSCapitalGainNonPropertyYNAnswerID As Integer?,
                             Optional WebUID As Integer? = Nothing,
                             Optional ClientID As Integer? = Nothing) As ProcResult


            ' If the user is configured to have row security, then enforce row security here
            Dim UserName As String = Nothing

            ' parameters for the stored procedure
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' is the record an update/insert?
            Dim IsUpdate As Boolean = TaxReturnID.HasValue
            ' Starts from the global setting; when a WebUID is given, the user's own HASCHANGELOG
            ' flag replaces it below. A supplied TaxReturnID marks the call as an update, none as
            ' an insert.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            Dim procResult As ProcResult

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Add parameters
                SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                ' The TaxReturnID parameter above is InputOutput so the procedure can hand back
                ' the saved ID. ClientID is never sent to the procedure and is used only for the
                ' row-security check.
                SQLParameters.Add(ParameterHelper.CreateParameter("NonUSCapitalGainNonPropertyYNAnswerID", SqlDbType.Int, ParameterDirection.[Input], NonUSCapitalGainNonPropertyYNAnswerID))
                SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.[Input], WebUID))

                ' set procResult information
                procResult = New ProcResult With {.ProcName = "usp_SaveTaxReturn_NonUSCapitalGainNonProperty", .RootName = "TaxReturn_NonUSCapitalGainNonProperty", .Parameters = SQLParameters, .ProcType = Enums.ProcType.SAVE}

                ' Same gate as Get: with row security on and no WebUID, nothing is saved and the
                ' result is finalised with the last flag set.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                ' Row security checks
                If WebUID.HasValue Then

                    ' Ensure that the user exists
                    Dim cacheItemTemp = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                    If Not cacheItemTemp.Success Then
                        procResult.Finalise(UserName, Nothing, cacheItemTemp.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' Get the UserName for onward logging, and whether or not a ChangeLog is required.
                    UserName = cacheItemTemp.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' Reads from the first user row. This flag decides whether the change log
                    ' below is built at all.
                    HasChangeLog = cacheItemTemp.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Ensure user has full access for this silo
                    cacheItemTemp = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheItemTemp.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    ' The full-access lookup is keyed by the USERROLEID taken from the user row
                    ' above.
                    If Not cacheItemTemp.Success Then
                        procResult.Finalise(UserName, Nothing, cacheItemTemp.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    ' A successful lookup that returns no rows means the role lacks full access to
                    ' this data.
                    If IsEmpty(cacheItemTemp.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' Ensure user has row securty access to this specific TaxReturnNonUSCapitalGainNonProperty record
                    cacheItemTemp = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    ' Row access is checked against the ClientID argument, not the TaxReturnID; a
                    ' Nothing ClientID is passed through unchanged.
                    If Not cacheItemTemp.Success Then
                        procResult.Finalise(UserName, Nothing, cacheItemTemp.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If
                    If IsEmpty(cacheItemTemp.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                End If

                ' Shown only after every security check has passed; the outer Finally hides it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Get the changelog
                Dim cl As New ChangeLogHelper(IsUpdate, False, False)
                ' 2025/03/05 changing to nullable types for the ChangeLog
                Dim currentData As CacheItem = Nothing
                Dim taxReturnID_Int As Integer? = Nothing
                Dim taxReturnType_Text As String = Nothing
                ' The current values default to Nothing, so on an insert each supplied value is
                ' compared against Nothing.
                Dim currentTaxReturnID_Int As Integer? = Nothing
                Dim currentNonUSCapitalGainNonProperty As Integer? = Nothing
                If HasChangeLog Then

                    ' Get the current values for this record from the database
                    If IsUpdate Then

                        ' Apply the filter to get the correct row
                        currentData = RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.Get(TaxReturnID, WebUID)

                        ' Reads the record as it stands before the save, through the data layer's
                        ' Get. A failed read stops the save before the database is written.
                        If Not currentData.Success Then
                            procResult.Finalise(Nothing, Nothing, currentData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        End If

                        ' Only the first row is used; an empty result leaves the current values as
                        ' Nothing.
                        If IsNotEmpty(currentData.Data) Then
                            currentTaxReturnID_Int = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            currentNonUSCapitalGainNonProperty = currentData.Data.Rows(0).Field(Of Integer?)(Fields.NONUSCAPITALGAINNONPROPERTYYNANSWERID)
                        End If

                    End If

                    ' Each Compare pairs the new value with the pre-save value under a display
                    ' label. ChangeLogHelper holds these pairs until HasChanges and ChangeText are
                    ' read after the save.
                    cl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, currentTaxReturnID_Int, Nothing, Nothing, False)
                    ' YNAnswer names are looked up for display only on the side whose ID has a
                    ' value. SafeRows(0)?. yields Nothing when no row comes back.
                    cl.Compare(Of Integer?)("Non-US Capital Gains/Losses (Non-Property)?", NonUSCapitalGainNonPropertyYNAnswerID, currentNonUSCapitalGainNonProperty, If(NonUSCapitalGainNonPropertyYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, NonUSCapitalGainNonPropertyYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(currentNonUSCapitalGainNonProperty.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, currentNonUSCapitalGainNonProperty, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)


                End If ' HasChangeLog

                Dim connection As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                ' Taken before the connection opens and passed to Finalise with the outcome.
                Dim FetchDateTimeTicks As Long = DateTime.Now.Ticks
                Try

                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_NonUSCapitalGainNonProperty), .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(SQLParameters.ToArray())
                    cmd.ExecuteNonQuery()

                    ' A null output ID is treated as a failure, since ReturnValue keys both the
                    ' caller's result and the change log. The lookup by "@TaxReturnID" needs the
                    ' parameter built above to carry that name.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    procResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value

                    ' Only non-web processes record the save in DBWebCacheExpiry.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_NonUSCapitalGainNonProperty)

                    procResult.Finalise(UserName, FetchDateTimeTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException

                    procResult.Finalise(UserName, FetchDateTimeTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception

                    procResult.Finalise(UserName, FetchDateTimeTicks, Nothing, ex, Nothing, False)

                Finally

                    ' Expire the cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' If the save succeeded and there are changes then write the change log
                    If HasChangeLog AndAlso procResult.Success AndAlso cl.HasChanges Then
                        ' The log is written only after a successful save that had differences.
                        ' The record is read back by the returned ID to label the entry with
                        ' TAXRETURNFULLNAME, and this read runs after the cache expiry call above.
                        Dim currentData2 = RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.[Get](procResult.ReturnValue, WebUID)
                        ' If(IsUpdate, 2, 1) sends 2 for an update and 1 for an insert. The
                        ' returned ID is the record key whether it was supplied or newly created.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), cl.ChangeText, procResult.ReturnValue, currentData2.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), taxReturnID_Int, taxReturnType_Text, Enums.DBChangeLogKey.TaxReturn_NonUSCapitalGainNonProperty, WebUID, Nothing, Nothing)
                    End If

                    ' Closes the connection whether the save succeeded or not, after the
                    ' change-log work.
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()

                End Try


            Finally

                ' Hides the hourglass on every exit, including security rejections that returned
                ' before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

            ' Reached only after the inner Try, which finalises procResult on every path.
            Return procResult

        End Function

#End Region

    End Class

End Namespace
