' Reads and writes one table's data through stored procedures, and keeps read results in a cache
' shared by all callers of the same API instance. Get applies the row-security gate, resolves the
' web user's logon, drops expired cache entries, then reuses a matching entry or loads a fresh one
' trimmed to a configured row limit, and returns a copy filtered by the user's row security. Save
' applies the same gate plus role and row permission lookups, builds a before/after change
' description when change logging is on, runs the save procedure and then expires related cache.
' Both report most failures through Finalise on the returned object.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.ProcResult
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USTravel

#Region "2. Api And Save Procedures"

    Public Class API

#Region "1. Cache Fields And Cache Existence Checker"

        ''' <summary>
        ''' Connection details used for every connection opened in Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe store of loaded result sets. Get adds entries and removes expired ones, so
        ''' entries last across calls for the life of this API object.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USTravel"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID; no match and duplicate IDs both
                ' give False.
                Return CacheItemList.Where(Function(item As CacheItem) (item.CacheItemID = id)).Count = 1
            End Get
        End Property

#End Region

#Region "3. Constructors"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "4. Get Procedures"

        Public Function [Get](
                    Optional TaxReturnID As Integer? = Nothing,
                    Optional WebUID As Integer? = Nothing
            ) As CacheItem

            ' Starts as an empty item carrying the requested key. If step 4 finds no cached match,
            ' MasterData stays Nothing and step 5 loads this same object.
            Dim cacheItem As CacheItem = New CacheItem(TaxReturnID)
            cacheItem.ProcName = "usp_GetTaxReturn_USTravel"
            cacheItem.RootName = "TaxReturn_USTravel"
            cacheItem.RootDisplayName = "TDO"
            Dim WebLogon As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                '1. If row security on, do not allow read unless Web. Web does access control for Read through Row Security Get Procedure
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    ' This is the only Get path that passes True as Finalise's last argument. It
                    ' returns with no data loaded.
                    cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItem
                End If

                '2. Set WebLogon
                If WebUID IsNot Nothing Then
                    Dim dbUserFromWebUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserFromWebUserResult.Success Then
                        cacheItem.Finalise(WebLogon, Nothing, dbUserFromWebUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItem
                    End If
                    ' Expects at least one row once the lookup succeeded. The composite user name
                    ' becomes the logon passed to every later Finalise call.
                    WebLogon = dbUserFromWebUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                '3. Purge expired cache items
                For n = 1 To CacheItemList.Count
                    ' Takes each entry out once and puts back only those not yet expired. Looping
                    ' over the starting Count examines each entry once even though kept entries go
                    ' back in. Example: three entries with one expired leaves two.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                '4. Find cache item
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Entries are scanned from latest expiry first, so the most recently loaded
                    ' match wins. Both branches match on TaxReturnID alone through ExactMatch,
                    ' whether or not the entry was truncated.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                '5. No cache data found so create new cache item and reload its MasterData
                '   Reasons: 1. New CacheItem has been created 
                '            2. CacheItem has expired and when looking for existing cache data we failed to find a match
                '            3. Cache Expiry in secs on a row is less than number of secs that have passed since data was loaded
                '            4. No cache expiry on a row - a typical case  when WebRowVersion <> APSRowVersion
                If cacheItem.MasterData Is Nothing Then
                    'Initialise new cache item
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit come from per-procedure settings looked up by
                    ' the procedure's enum value. The current tick count serves as the new cache
                    ' ID.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USTravel)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USTravel)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USTravel)

                    'Initialise ADO Stuff
                    Dim conn As Connection = New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStart As Long = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    'Get data
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' Throwing here sends the connection error to the general catch below,
                        ' where Finalise records it.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        'Get data into data table
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                        ' SQLParameters creates new SqlParameter objects on each read, so these
                        ' differ from the ones stored in cacheItem.Parameters; an SqlParameter
                        ' cannot belong to two parameter collections at once.
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraints
                        ' during Fill, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check if this result data set exceeds max rows. If so then only include max rows number of rows
                        If (dt.Rows.Count > cacheItem.MaxRows) Then
                            ' Example: with MaxRows 500 and 620 rows returned, the first 500 are
                            ' kept and the item is marked IsMaxRows, which later triggers
                            ' HandleDALIsMaxRows.
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        'Assign data to cache item
                        cacheItem.MasterData = dt

                        'Add new cache item to array
                        CacheItemList.Add(cacheItem)

                        ' The item enters the shared cache only after a successful fill, so a load
                        ' that throws is never cached.
                        cacheItem.Finalise(WebLogon, procStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other errors are passed to Finalise in different argument
                        ' positions.
                        cacheItem.Finalise(WebLogon, procStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(WebLogon, procStart, Nothing, ex, Nothing, False)
                    Finally
                        ' Closing and disposing here covers both successful and failed loads.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    'Return error message
                    If Not cacheItem.Success Then Return cacheItem
                End If

                'Call HandleDALIsMaxRows delegate if populated by RENNONOR - only populated by Web project
                If cacheItem.IsMaxRows Then
                    ' Also runs for cached truncated items, because IsMaxRows is stored on the
                    ' cache entry itself.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                'Apply Linq - row security filtering and/or Choice/Pick list filtering
                '1. row security
                '2. choice/pick list
                Return cacheItem.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit, including early returns and exceptions, even when the
                ' hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

#End Region

#Region "5. Save Procedures"

        ''' <summary>
        ''' Saves the answer for one tax return and returns the resulting ID in ReturnValue. A
        ''' Nothing TaxReturnID is treated as a new record. ClientID is used only for the row
        ''' security check and is not sent to the procedure.
        ''' </summary>
        Public Function Save(
            ByVal TaxReturnID As Integer?,
            ByVal USTravelYNAnswerID As Integer?,
            Optional ByVal WebUID As Integer? = Nothing,
            Optional ClientID As Integer? = Nothing
            ) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim WebLogon As String = Nothing
            ' Also decides whether old values are read for the change log and whether the logged
            ' change type is 2 (existing) or 1 (new).
            Dim dataExists As Boolean = TaxReturnID.HasValue
            ' Defaults to the global setting; for a web user, that user's own flag replaces it
            ' below.
            Dim changeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' InputOutput, so the procedure can send back the saved record's ID, which is read
                ' after execution.
                parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                parameters.Add(ParameterHelper.CreateParameter("USTravelYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USTravelYNAnswerID))
                parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim saveResult As New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_USTravel",
                    .RootName = "TaxReturn_USTravel",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.SAVE
                }

                '1. If row security on, do not allow save/delete unless Web. Web does access control for Write through Row Security Get Procedure
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    ' Same gate as Get: with row security on, callers without a WebUID are refused
                    ' before any lookup.
                    saveResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return saveResult
                End If

                If WebUID Is Nothing Then
                    '2. Desktop only functionality
                    '3. No user supplied, assumed logged on user has access to save 
                Else
                    '4. Else perform role and row security ACL lookups for the user supplied.
                    '4a. Role Security
                    Dim securityRightsResult As Framework.CacheItem

                    '4b. Set WebLogon
                    Dim dbUserFromWebUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserFromWebUserResult.Success Then
                        saveResult.Finalise(WebLogon, Nothing, dbUserFromWebUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If
                    ' Expects at least one user row once the lookup succeeded.
                    WebLogon = dbUserFromWebUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The web user's own flag overrides RENNONOR.HasChangeLog for this save.
                    changeLog = dbUserFromWebUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    '4b. Role Security
                    securityRightsResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserFromWebUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    ' A failed lookup stops the save. A successful lookup that returns no rows
                    ' also stops it, as lack of full access for the role.
                    If Not securityRightsResult.Success Then
                        saveResult.Finalise(WebLogon, Nothing, securityRightsResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If

                    'No data rows returned means the role does not have full access therefore cannot post data                
                    If GeneralHelpers.IsEmpty(securityRightsResult.Data) Then
                        saveResult.Finalise(WebLogon, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If

                    '4c. Row Security
                    securityRightsResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    ' Row security is checked for the supplied ClientID, with the two flags set
                    ' the other way round from the read lookup in ApplyLinq.
                    If Not securityRightsResult.Success Then
                        saveResult.Finalise(WebLogon, Nothing, securityRightsResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If

                    'No data rows returned means the role does not have full access therefore cannot post data                
                    If GeneralHelpers.IsEmpty(securityRightsResult.Data) Then
                        saveResult.Finalise(WebLogon, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If

                End If

                ' Shown only after every check has passed, so the early returns above skip it; the
                ' outer Finally always hides it.
                RENNONOR.ShowDALHourGlass?.Invoke

                '5. Get Old Data For Change Log
                Dim changeLogHelper As ChangeLogHelper = New ChangeLogHelper(dataExists, False, False)

                ' Old values default to Nothing, so for a new record or an empty old read each
                ' field is compared against Nothing.
                Dim TraveloldData As CacheItem = Nothing
                Dim changeLogClientID As Integer? = Nothing
                Dim changeLogClientName As String = Nothing

                Dim TraveloldTaxReturnID As Integer? = Nothing
                Dim TraveloldUSTravelYNAnswerID As Integer? = Nothing


                If changeLog Then
                    'Get old data
                    If dataExists Then
                        ' Reads the old values through the public data layer before saving, so
                        ' this read goes through Get's caching and row-security filtering.
                        TraveloldData = RENNONOR.DataLayer.TaxReturn_USTravel.Get(TaxReturnID, WebUID)
                        If Not TraveloldData.Success Then
                            saveResult.Finalise(Nothing, Nothing, TraveloldData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return saveResult
                        Else
                            ' If filtering leaves no rows, the old values stay Nothing.
                            If GeneralHelpers.IsNotEmpty(TraveloldData.Data) Then
                                TraveloldTaxReturnID = TraveloldData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                                TraveloldUSTravelYNAnswerID = TraveloldData.Data.Rows(0).Field(Of Integer?)(Fields.USTRAVELYNANSWERID)
                            End If
                        End If
                    End If

                    'Create change log string
                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, TraveloldTaxReturnID, Nothing, Nothing, False)
                    ' Raw IDs are compared to detect a change, while display names are looked up
                    ' for both new and old values; the ?. gives Nothing when no answer row is
                    ' found.
                    changeLogHelper.Compare("Trips back to US?", USTravelYNAnswerID, TraveloldUSTravelYNAnswerID, If(USTravelYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, USTravelYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(TraveloldUSTravelYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, TraveloldUSTravelYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

                End If

                '6. Save Data
                Dim conn As New Connection
                Dim procStart As Long = DateTime.Now.Ticks

                Try
                    ' Throwing here sends the connection error to the general catch below.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    Dim cmd As New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USTravel),
                                .CommandText = saveResult.ProcName
                            }

                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A DBNull output ID after execution is raised as an error, so the general
                    ' catch finalises the save as failed.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    saveResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value

                    '6a. Update APSUser with cache expiry datetime
                    If Not RENNONOR.IsWeb Then _
                            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USTravel)

                    saveResult.Finalise(WebLogon, procStart, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    saveResult.Finalise(WebLogon, procStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    saveResult.Finalise(WebLogon, procStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the save succeeded or failed, and before the change-log read
                    ' below.
                    CacheExpiry.ExpireSaveRelatedCache()

                    '6b. Check if any changes were made
                    If changeLog AndAlso saveResult.Success AndAlso changeLogHelper.HasChanges Then
                        ' Re-reads the saved record by its returned ID only to get its full name
                        ' for the log entry. The change type is 2 for an existing record and 1 for
                        ' a new one.
                        Dim TaxReturn_USTravel As CacheItem = RENNONOR.DataLayer.TaxReturn_USTravel.Get(saveResult.ReturnValue, WebUID)
                        'Change log save
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(dataExists, 2, 1), changeLogHelper.ChangeText, saveResult.ReturnValue, TaxReturn_USTravel.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), changeLogClientID, changeLogClientName, Constants.Enums.DBChangeLogKey.TaxReturn_USTravel, WebUID, Nothing, Nothing)
                    End If

                    ' Closes the connection on every path, after the change log has been written.
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Success and error details come from whichever Finalise call ran above.
                Return saveResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

#End Region

    End Class

#End Region

End Namespace
