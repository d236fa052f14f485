' Reads and saves the property-income answer of a tax return through two stored procedures, and
' keeps a per-instance, in-memory cache of read results. Get checks row security, purges expired
' cache items, then reuses the newest matching item or fills a new one from
' usp_GetTaxReturn_PropertyIncome, and filters it through ApplyLinq for the web user. Save checks
' web-user, role and row security, gathers old and new values for the change log, runs
' usp_SaveTaxReturn_PropertyIncome and returns the record ID the procedure reports. Database
' errors reach the caller through Finalise on the result object, not as exceptions, and both
' methods bracket their work with the global hourglass hooks.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Silos.ChangeLog
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel

Namespace DAL.Silos.TaxReturn_PropertyIncome
    ''' <summary>
    ''' Each instance owns its own cache list and credentials, and each query opens a fresh
    ''' connection with those credentials.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Filled results kept for reuse by Get. Items are added only after a successful fill, and
        ''' expired ones are removed at the start of each Get call.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_PropertyIncome"

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this CacheItemID, so zero matches and
                ' duplicate matches both give False. IDs are the Date.Now.Ticks value taken when
                ' the item was filled.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the cached or freshly queried rows for TaxReturnID, as seen by WebUID. A failed
        ''' lookup or query comes back as an unsuccessful CacheItem whose error was set by Finalise.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item keyed on the requested ID. A cache hit below replaces it;
            ' otherwise it is filled from the database.
            Dim result As New CacheItem(TaxReturnID)
            result.ProcName = "usp_GetTaxReturn_PropertyIncome"
            result.RootName = "TaxReturn_PropertyIncome"
            result.RootDisplayName = "TDO"

            Dim CompositeUsername As String = Nothing
            ' The activity time is stamped on every call, including calls that end at the early
            ' security return.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'If IsRowSecurity and passing a single ID and no WebUID then skip retrieval query
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on, a call without a WebUID is finalised with its last
                    ' flag set and returns before the cache or the database is touched.
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim webUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not webUserCacheItem.Success Then
                        result.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage)
                        Return result
                    End If

                    ' Username from the first row of the web-user lookup; it is passed to every
                    ' later Finalise in this call.
                    CompositeUsername = webUserCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Purge old saved cache items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Goes once around the collection: each item is taken and put back only if its
                    ' ExpiryDateTime is still in the future, so after the loop only live items
                    ' remain. The loop bound is the count read when the loop starts.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Check for cache
                For Each item In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)         ' Pick the most recent non-expired item with the matching TaxReturnID

                    ' Both branches do the same thing: they take the first item, in newest-expiry
                    ' order, whose TaxReturnID passes ExactMatch against the requested ID.
                    If item.IsMaxRows Then
                        'Item does not have all rows, so check ID
                        If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            'Found non-expired, matching item with sufficient rows
                            result = item
                            Exit For
                        End If
                    Else
                        'Item has all rows, so check ID
                        If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            'Found non-expired, matching item
                            result = item
                            Exit For
                        End If
                    End If

                Next

                'Load the cache item if it is new
                If result.MasterData Is Nothing Then
                    '------------------------------------------------------
                    'Request data
                    '------------------------------------------------------
                    result.CacheItemID = Date.Now.Ticks
                    ' The timeout, the cache lifetime and the row cap are each looked up from the
                    ' data layer's settings for this stored procedure.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_PropertyIncome)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_PropertyIncome)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_PropertyIncome)

                    Dim cn As New Connection
                    Dim com As SqlCommand
                    Dim dad As New SqlDataAdapter
                    Dim masterData As New DataTable
                    Dim StartTicks = DateTime.Now.Ticks
                    ' The parameters are recorded on the result before execution, so they are
                    ' present even when the query fails.
                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception that carries the connection error, so
                        ' the general Catch below reports it.
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

                        com = New SqlCommand
                        With com
                            .Connection = cn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = result.QueryTimeout
                            .CommandText = result.ProcName
                            .Parameters.AddRange(result.SQLParameters.ToArray)
                        End With

                        dad.SelectCommand = com

                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraint checks while Fill loads the rows.
                        masterData.BeginLoadData()
                        dad.Fill(masterData)
                        masterData.EndLoadData()

                        'Hint that there might be more data if more than MaxRows were returned
                        If masterData.Rows.Count > result.MaxRows Then
                            ' Example: with MaxRows 500 and 501 rows returned, the item is flagged
                            ' and keeps only the first 500 rows.
                            result.IsMaxRows = True

                            'Crop results to MaxRows
                            masterData = masterData.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = masterData

                        ' Only a fill that gets this far enters the cache. An exception above
                        ' skips this Add, so a failed query is never reused.
                        CacheItemList.Add(result)

                        result.Finalise(CompositeUsername, StartTicks)

                    Catch ex2 As SqlException
                        '-----------------------------------------
                        'SQL error
                        '-----------------------------------------
                        result.Finalise(CompositeUsername, StartTicks, , , ex2)
                    Catch ex As Exception
                        '-----------------------------------------
                        'Normal error
                        '-----------------------------------------
                        result.Finalise(CompositeUsername, StartTicks, , ex)
                    Finally
                        '-----------------------------------------
                        'Cleanup
                        '-----------------------------------------
                        If cn IsNot Nothing Then cn.CloseConn()
                        ' This cleanup runs whether the fill succeeded or failed.
                        cn.Dispose()
                        dad?.Dispose()
                    End Try

                    '-----------------------
                    'Abort if not successful
                    '-----------------------
                    If Not result.Success Then Return result

                End If

                'Handle extended query
                If result.IsMaxRows Then
                    ' Raised for fresh items and cached items alike whenever the row cap was hit,
                    ' so a host can react to partial data. The hook is optional.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                '-----------------------
                'Apply LINQ-based WebUID
                '-----------------------
                Return result.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit, including the early returns made before the hourglass was
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Public Function [Save](
              TaxReturnID As Integer?,
              PropertyIncomeYNAnswerID As Integer?,
              Optional WebUID As Integer? = Nothing,
              Optional ClientID As Integer? = Nothing
             ) As ProcResult

            ' TaxReturnID is InputOutput so that the procedure can hand an ID back, which becomes
            ' ReturnValue.
            Dim Params As New List(Of SqlParameter)

            Dim CompositeUsername As String = Nothing
            ' Whether an ID was supplied decides whether old values are read and which change-log
            ' action code is written.
            Dim hasRecord = TaxReturnID.HasValue
            ' Global default, replaced below by the web user's own flag.
            Dim hasChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                '-----------------------------------------
                'Parameters + ProcResult 
                '-----------------------------------------
                Params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                Params.Add(ParameterHelper.CreateParameter("PropertyIncomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PropertyIncomeYNAnswerID))
                Params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim ProcResult As New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_PropertyIncome",
                    .RootName = "TaxReturn_PropertyIncome",
                    .Parameters = Params,
                    .ProcType = ProcType.SAVE
                }

                ' Same short-circuit as in Get: with row security on, a call without a WebUID
                ' returns without saving.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ProcResult
                End If

                '------------------------------------------------------
                'Webuser specific
                '------------------------------------------------------
                If WebUID.HasValue Then

                    'Webuser cache item
                    Dim webUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    'Check webuser cache item
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage)
                        Return ProcResult
                    End If

                    CompositeUsername = webUserCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's change-log flag replaces the global one for this save.
                    hasChangeLog = webUserCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'Role Security
                    webUserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(
                        561,
                        webUserCacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID)
                    )

                    ' A failed role lookup or an empty result stops the save before any data is
                    ' written. The row-security check below follows the same pattern for ClientID
                    ' and WebUID.
                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage)
                        Return ProcResult
                    End If

                    If IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data")
                        Return ProcResult
                    End If

                    'Row Security
                    webUserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(
                        ClientID,
                        WebUID,
                        True,
                        False
                    )

                    If Not webUserCacheItem.Success Then
                        ProcResult.Finalise(CompositeUsername, Nothing, webUserCacheItem.ExtendedErrorMessage)
                        Return ProcResult
                    End If

                    If IsEmpty(webUserCacheItem.Data) Then
                        ProcResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data")
                        Return ProcResult
                    End If

                End If

                ' The hourglass is shown only after all security checks pass; the outer Finally
                ' hides it on every exit.
                RENNONOR.ShowDALHourGlass?.Invoke()

                '-----------------------------------------
                'ChangeLogHelper
                '-----------------------------------------
                Dim hChangeLog As New ChangeLogHelper(hasRecord, False, False)

                'CacheItem
                Dim TaxReturn_PropertyIncomeCacheItem As CacheItem = Nothing
                'OLD
                Dim oClientID As Integer? = Nothing
                Dim oClientName As String = Nothing
                Dim oTaxReturnID As Integer? = Nothing
                Dim oPropertyIncomeYNAnswerID As Integer? = Nothing

                ' Old values are read only when change logging applies and an ID was supplied. A
                ' failed read aborts the save before the procedure runs.
                If hasChangeLog Then

                    'Get the old values
                    If hasRecord Then

                        TaxReturn_PropertyIncomeCacheItem = RENNONOR.DataLayer.TaxReturn_PropertyIncome.Get(TaxReturnID, WebUID)

                        If Not TaxReturn_PropertyIncomeCacheItem.Success Then
                            ProcResult.Finalise(, , TaxReturn_PropertyIncomeCacheItem.ExtendedErrorMessage)
                            Return ProcResult
                        End If

                        ' When no row comes back, both old values stay Nothing.
                        If IsNotEmpty(TaxReturn_PropertyIncomeCacheItem.Data) Then
                            oTaxReturnID = TaxReturn_PropertyIncomeCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            oPropertyIncomeYNAnswerID = TaxReturn_PropertyIncomeCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.PROPERTYINCOMEYNANSWERID)
                        End If

                    End If

                    ' TaxReturnID is compared without display text.
                    hChangeLog.Compare(
                            "TaxReturnID",
                            TaxReturnID,
                            oTaxReturnID,
                            Nothing,
                            Nothing,
                            False
                        )

                    ' YNAnswer names are passed as display text, each looked up only when its ID
                    ' has a value. SafeRows with ?. yields Nothing when the lookup returns no row.
                    hChangeLog.Compare(
                            "Rental Income or Expense?",
                            PropertyIncomeYNAnswerID,
                            oPropertyIncomeYNAnswerID,
                            If(PropertyIncomeYNAnswerID.HasValue, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, PropertyIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing),
                            If(oPropertyIncomeYNAnswerID.HasValue, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oPropertyIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing),
                            False
                        )
                End If

                '-----------------------------------------
                'Execution
                '-----------------------------------------
                Dim client As New Connection
                Dim com As SqlCommand
                Dim startTicks = DateTime.Now.Ticks

                Try

                    ' A failed open is thrown so that the general Catch below finalises it.
                    If (Not client.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                        Throw New Exception(client.ConnectionError)
                    End If

                    com = New SqlCommand With {
                        .Connection = client.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_PropertyIncome),
                        .CommandText = ProcResult.ProcName
                    }

                    com.Parameters.AddRange(Params.ToArray)
                    ' The output value of TaxReturnID is read from the command's parameters after
                    ' this call.
                    com.ExecuteNonQuery()

                    '-----------------------------------------
                    'ReturnValues
                    '-----------------------------------------
                    If com.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    ' Reaching this line means the procedure set @TaxReturnID, because DBNull was
                    ' turned into an exception above. The lookup by "@TaxReturnID" relies on the
                    ' name that CreateParameter gave the parameter.
                    ProcResult.ReturnValue = CType(com.Parameters("@TaxReturnID").Value, Integer?)

                    '-----------------------------------------
                    'Cache expiry: 
                    '-----------------------------------------
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_PropertyIncome)

                    '-----------------------------------------
                    'Finalise 
                    '-----------------------------------------
                    ProcResult.Finalise(CompositeUsername, startTicks)

                Catch ex2 As SqlException
                    '-----------------------------------------
                    'SQL error
                    '-----------------------------------------
                    ProcResult.Finalise(CompositeUsername, startTicks, , , ex2)
                Catch ex As Exception
                    '-----------------------------------------
                    'Normal error
                    '-----------------------------------------
                    ProcResult.Finalise(CompositeUsername, startTicks, , ex)
                Finally
                    '-----------------------------------------
                    'ExpireSaveRelatedCache
                    '-----------------------------------------
                    CacheExpiry.ExpireSaveRelatedCache()

                    '-----------------------------------------
                    'Log To ChangeLog
                    '-----------------------------------------
                    If hasChangeLog AndAlso
                       ProcResult.Success AndAlso
                       hChangeLog.HasChanges Then

                        ' This is in the Finally, after ExpireSaveRelatedCache has run for success
                        ' and failure alike. A log entry is written only for a successful save
                        ' with detected changes, and the saved row is read again by the returned
                        ' ID to get its full name for the entry.
                        Dim TaxReturnPropertyIncomeCacheItem = RENNONOR.DataLayer.TaxReturn_PropertyIncome.Get(ProcResult.ReturnValue, WebUID)

                        ' Action code 2 is written when an ID was supplied and 1 when none was.
                        RENNONOR.DataLayer.ChangeLog.Save(
                            Nothing,
                            If(hasRecord, 2, 1),
                            hChangeLog.ChangeText,
                            ProcResult.ReturnValue,
                            SafeRows(TaxReturnPropertyIncomeCacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                            oClientID,
                            oClientName,
                            Enums.DBChangeLogKey.TaxReturn_PropertyIncome,
                            WebUID,
                            Nothing,
                            Nothing
                        )
                    End If

                    '-----------------------------------------
                    'Cleanup
                    '-----------------------------------------
                    If client IsNot Nothing Then
                        client.CloseConn()
                    End If

                    ' The connection is closed and disposed after the change-log write, whether or
                    ' not the save succeeded.
                    client.Dispose()
                End Try

                ' The catches have already folded any database error into ProcResult, so it is
                ' returned either way.
                Return ProcResult

            Finally
                ' Runs on every exit, including the security returns made before the hourglass was
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
