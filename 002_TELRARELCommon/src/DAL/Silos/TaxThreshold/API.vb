' Reads, saves and deletes tax threshold records through stored procedures, and keeps read results
' in a cache held by each API instance. Get first drops expired cache entries, then reuses a
' matching entry or runs usp_GetTaxThreshold, trims the rows to the configured maximum and caches
' the result before ApplyLinq filters it by ID. Save and Delete each run one procedure as a
' non-query and always call their CacheExpiry routine in Finally, so cached reads are expired
' whether or not the write worked. Every method updates RENNONOR.LastActivityDateTime and brackets
' its database work with the hourglass callbacks. Exceptions from the database work are caught and
' passed to Finalise on the returned object.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

#Region " TaxThreshold "
Namespace DAL.Silos.TaxThreshold
    Public Class API
        ''' <summary>
        ''' Supplies the server, database, user name and password for every connection that Get,
        ''' Save and Delete open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get call on this instance. Get empties it and refills it to purge
        ''' expired entries, and it adds an item only after a successful load.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxThreshold"

        ''' <summary>
        ''' True only when exactly one cached entry has this CacheItemID. Zero matches or duplicate
        ''' IDs both give False. IDs are tick counts set when an entry is loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached or newly loaded CacheItem filtered by TaxThresholdID. Nothing asks for
        ''' all rows, and failed loads come back unfiltered with Success False.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxThresholdID As Integer? = Nothing) As CacheItem
            ' This fresh item is loaded and cached only if the lookup below finds no reusable
            ' entry.
            Dim cacheItem As New CacheItem(TaxThresholdID) With {.ProcName = "usp_GetTaxThreshold", .RootName = "TaxThreshold", .RootDisplayName = "TaxThreshold"}

            Dim errorMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Clear anything that has expired in the cache
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once. It is added back only if its expiry is still in the future. With the
                    ' default queue-backed store, re-added items go to the tail, so none are
                    ' visited twice.
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
                Next

                ' Do we have it in the cache already ?
                For Each cachedItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated (max-rows) entry does not hold every row, so it is reused only
                    ' when its ID passes ExactMatch against the request. Entries are scanned
                    ' latest-expiry first, so the freshest match wins.
                    If cachedItem.IsMaxRows Then
                        ' Was it for all records ?
                        If Not GeneralHelpers.ExactMatch(cachedItem.TaxThresholdID, TaxThresholdID) Then
                            Continue For
                        End If

                        cacheItem = cachedItem

                        Exit For
                    ElseIf cachedItem.TaxThresholdID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.TaxThresholdID, TaxThresholdID) Then
                        cacheItem = cachedItem

                        Exit For
                    End If
                Next

                ' Is the data not yet loaded ?
                If cacheItem.MasterData Is Nothing Then
                    ' Ticks make the ID unique in practice. Two loads within the same tick would
                    ' share an ID, and CacheExists would then report False for it.
                    cacheItem.CacheItemID = Date.Now.Ticks

                    ' Timeout, cache lifetime and row cap are looked up per procedure from
                    ' DataLayer before the query runs.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxThreshold)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxThreshold)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxThreshold)

                    ' Load our Data via the datalayer

                    Dim cn As New Framework.Connection
                    Dim cm As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time passed to Finalise so elapsed time can be worked out on success
                    ' or failure.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes a general exception carrying ConnectionError. The
                        ' second Catch below routes it to Finalise.
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If

                        cm = New SqlClient.SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                        cm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        da.SelectCommand = cm

                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' adds rows, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)

                        dt.EndLoadData()

                        ' If MaxRows is Nothing, the nullable comparison is not True, so no
                        ' trimming happens. With MaxRows 500 and 650 rows returned, IsMaxRows
                        ' becomes True and only the first 500 rows are kept. With MaxRows 0, Take
                        ' yields no rows and CopyToDataTable throws, which the generic Catch
                        ' records.
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' The item is cached only after Fill succeeds, so a failed load is never
                        ' cached and the next call queries again.
                        cacheItem.MasterData = dt

                        ' Add the record to our Cache
                        Me.CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ' SQL errors go in a different Finalise argument slot from other
                        ' exceptions, so the result can tell the two apart.
                        cacheItem.Finalise(errorMessage, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' cn was created with New above, so the close always runs before Dispose
                        ' releases the connection and adapter.
                        If cn IsNot Nothing Then
                            cn.CloseConn()
                        End If
                        cn.Dispose()

                        da.Dispose()
                    End Try

                    ' A failed load returns here, skipping the max-rows handler and ApplyLinq.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If

                ' The handler fires both for fresh truncated loads and for reused truncated cache
                ' entries. ApplyLinq then narrows the rows to the requested ID.
                If cacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Expression passed from the Business Logic Layer
                Return cacheItem.ApplyLinq(TaxThresholdID)
            Finally
                ' Hide runs on every path, including cache hits where Show was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Writes one tax threshold record through usp_SaveTaxThreshold and returns a ProcResult.
        ''' Its ReturnValue is the TaxThresholdID the procedure writes back.
        ''' </summary>
        Public Function Save(ByVal CalendarYear As Integer?, ByVal FEIEEarningsThreshold As Decimal?, ByVal TaxThresholdID As Integer?, ByVal GivenGiftThreshold As Decimal?, ByVal MaxChildTaxCreditDependentAge As Integer?, ByVal MaxDependentCount As Integer?, ByVal MaxHeadOfHouseholdDependentAge As Integer?, ByVal MaxHeadOfHouseholdDependentFTEAge As Integer?, ByVal MaxPropertyCount As Integer?, ByVal ReceivedGiftThreshold As Decimal?, ByVal ForeignAssetThreshold As Decimal?, ByVal FTEEarningsThreshold As Decimal?, ByVal HeadOfHouseholdDeduction As Decimal?, ByVal MarriedFilingJointlyDeduction As Decimal?, ByVal ReceivedCorporateGiftThreshold As Decimal?, ByVal SingleOrMarriedFilingSeparatelyDeduction As Decimal?, ByVal SpecifiedForeignFinancialAssetThreshold As Decimal?, ByVal SpecifiedForeignFinancialAssetThresholdEndOfYear As Decimal?, ByVal SpecifiedForeignFinancialAssetThresholdEndYearMFJ As Decimal?, ByVal SpecifiedForeignFinancialAssetThresholdMFJ As Decimal?) As ProcResult
            ' Exceptions while building these parameters are outside the inner Catch blocks and
            ' reach the caller.
            Dim pList As New List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing

            Dim procResult As ProcResult

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Create our Parameters for the Data Layer
                pList.Add(ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))
                pList.Add(ParameterHelper.CreateParameter("FEIEEarningsThreshold", SqlDbType.Decimal, ParameterDirection.Input, FEIEEarningsThreshold))
                ' InputOutput lets the procedure write the ID back. The lookup by
                ' "@TaxThresholdID" after execution must match the name CreateParameter gives this
                ' parameter.
                pList.Add(ParameterHelper.CreateParameter("TaxThresholdID", SqlDbType.Int, ParameterDirection.InputOutput, TaxThresholdID))
                pList.Add(ParameterHelper.CreateParameter("GivenGiftThreshold", SqlDbType.Decimal, ParameterDirection.Input, GivenGiftThreshold))
                pList.Add(ParameterHelper.CreateParameter("MaxChildTaxCreditDependentAge", SqlDbType.Int, ParameterDirection.Input, MaxChildTaxCreditDependentAge))
                pList.Add(ParameterHelper.CreateParameter("MaxDependentCount", SqlDbType.Int, ParameterDirection.Input, MaxDependentCount))
                pList.Add(ParameterHelper.CreateParameter("MaxHeadOfHouseholdDependentAge", SqlDbType.Int, ParameterDirection.Input, MaxHeadOfHouseholdDependentAge))
                pList.Add(ParameterHelper.CreateParameter("MaxHeadOfHouseholdDependentFTEAge", SqlDbType.Int, ParameterDirection.Input, MaxHeadOfHouseholdDependentFTEAge))
                pList.Add(ParameterHelper.CreateParameter("MaxPropertyCount", SqlDbType.Int, ParameterDirection.Input, MaxPropertyCount))
                pList.Add(ParameterHelper.CreateParameter("ReceivedGiftThreshold", SqlDbType.Decimal, ParameterDirection.Input, ReceivedGiftThreshold))
                pList.Add(ParameterHelper.CreateParameter("ForeignAssetThreshold", SqlDbType.Decimal, ParameterDirection.Input, ForeignAssetThreshold))
                pList.Add(ParameterHelper.CreateParameter("FTEEarningsThreshold", SqlDbType.Decimal, ParameterDirection.Input, FTEEarningsThreshold))
                pList.Add(ParameterHelper.CreateParameter("HeadOfHouseholdDeduction", SqlDbType.Decimal, ParameterDirection.Input, HeadOfHouseholdDeduction))
                pList.Add(ParameterHelper.CreateParameter("MarriedFilingJointlyDeduction", SqlDbType.Decimal, ParameterDirection.Input, MarriedFilingJointlyDeduction))
                pList.Add(ParameterHelper.CreateParameter("ReceivedCorporateGiftThreshold", SqlDbType.Decimal, ParameterDirection.Input, ReceivedCorporateGiftThreshold))
                pList.Add(ParameterHelper.CreateParameter("SingleOrMarriedFilingSeparatelyDeduction", SqlDbType.Decimal, ParameterDirection.Input, SingleOrMarriedFilingSeparatelyDeduction))
                pList.Add(ParameterHelper.CreateParameter("SpecifiedForeignFinancialAssetThreshold", SqlDbType.Decimal, ParameterDirection.Input, SpecifiedForeignFinancialAssetThreshold))
                pList.Add(ParameterHelper.CreateParameter("SpecifiedForeignFinancialAssetThresholdEndOfYear", SqlDbType.Decimal, ParameterDirection.Input, SpecifiedForeignFinancialAssetThresholdEndOfYear))
                pList.Add(ParameterHelper.CreateParameter("SpecifiedForeignFinancialAssetThresholdEndYearMFJ", SqlDbType.Decimal, ParameterDirection.Input, SpecifiedForeignFinancialAssetThresholdEndYearMFJ))
                pList.Add(ParameterHelper.CreateParameter("SpecifiedForeignFinancialAssetThresholdMFJ", SqlDbType.Decimal, ParameterDirection.Input, SpecifiedForeignFinancialAssetThresholdMFJ))

                ' This one object gathers the procedure name, parameters and outcome, and the
                ' caller receives it.
                procResult = New ProcResult With {.ProcName = "usp_SaveTaxThreshold", .RootName = "TaxThreshold", .Parameters = pList, .ProcType = Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Framework.Connection
                Dim cm As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    ' The timeout comes from the save procedure's DataLayer setting, not from any
                    ' cache item.
                    cm = New SqlClient.SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxThreshold), .CommandText = procResult.ProcName}

                    cm.Parameters.AddRange(pList.ToArray)

                    cm.ExecuteNonQuery()

                    ' A DBNull ID is treated as a failure. The thrown exception reaches the
                    ' generic Catch, and ReturnValue stays unset.
                    If cm.Parameters("@TaxThresholdID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxThresholdID")
                    End If

                    procResult.ReturnValue = CType(cm.Parameters("@TaxThresholdID").Value, Integer?)

                    ' Outside web mode, the save is recorded through DBWebCacheExpiry for this
                    ' procedure.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxThreshold)
                    End If

                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Cache Expiry
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' ExpireSaveRelatedCache above has already run whether the save succeeded or
                    ' failed, before the connection is closed and disposed.
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' Failures are reported through the Finalise state on procResult, not as exceptions,
            ' once execution reaches the inner Try.
            Return procResult
        End Function

        ''' <summary>
        ''' Deletes one record through usp_DeleteTaxThreshold and reports the outcome in a
        ''' ProcResult with no return value set.
        ''' </summary>
        Public Function Delete(ByVal TaxThresholdID As Integer?) As ProcResult
            Dim pList As New List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing

            Dim procResult As ProcResult

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Input only: unlike Save, nothing is read back from the command after execution.
                pList.Add(ParameterHelper.CreateParameter("TaxThresholdID", SqlDbType.Int, ParameterDirection.Input, TaxThresholdID))

                procResult = New ProcResult With {.ProcName = "usp_DeleteTaxThreshold", .RootName = "TaxThreshold", .Parameters = pList, .ProcType = Enums.ProcType.DELETE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Framework.Connection
                Dim cm As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cm = New SqlClient.SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxThreshold), .CommandText = procResult.ProcName}

                    cm.Parameters.AddRange(pList.ToArray)

                    ' A non-query with no result check, so success means only that no exception
                    ' was raised.
                    cm.ExecuteNonQuery()

                    ' Outside web mode, the delete is recorded through DBWebCacheExpiry, just as
                    ' Save records a save.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxThreshold)
                    End If

                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Cache Expiry
                    CacheExpiry.ExpireDeleteRelatedCache()

                    ' ExpireDeleteRelatedCache above runs on success and failure alike, before the
                    ' connection is released.
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                End Try
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' The caller inspects this result for success or error details, since database
            ' exceptions were caught and finalised.
            Return procResult
        End Function

    End Class
End Namespace
#End Region
