' Reads and saves a tax return's advance child tax credit answer through stored procedures, and
' keeps read results in an in-memory list of expiring cache items. Get checks the caller's access,
' drops expired items, and reuses the unexpired item with the latest expiry that matches the
' TaxReturnID, or else loads a new one from the database. Save checks user, role and row access,
' and can build a change log by reading the stored row through Get and comparing it with the new
' values. It then runs the save procedure, reads back the TaxReturnID output, expires related
' cache and writes the change log when there are changes. Both methods record activity time and
' hide the DAL hourglass in an outer Finally on every path.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_AdvanceChildTaxCredit
    Public Class API

#Region "Private Properties"
        ''' <summary>
        ''' Set once by the constructor and used to open every connection in Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Internal Properties"
#End Region

#Region "Friend Properties"
        ''' <summary>
        ''' Shared by every Get call on this instance. An item is added only after a successful
        ''' Fill, and is removed by the expiry pass at the start of a later Get.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_AdvanceChildTaxCredit"
#End Region

#Region "Public Properties"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this id, so two items sharing an id give
                ' False. Ids are the Ticks value stamped at load time.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Public Functions"
        ''' <summary>
        ''' Returns a cached or freshly loaded CacheItem for TaxReturnID. WebUID drives the security
        ''' checks and is passed on to ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim result As CacheItem
            ' Starts as a fresh item with no MasterData. If a matching cached item is found it
            ' replaces this one, and this one is discarded.
            result = New CacheItem(TaxReturnID)

            ' Setup
            result.ProcName = "usp_GetTaxReturn_AdvanceChildTaxCredit"
            result.RootName = "TaxReturn_AdvanceChildTaxCredit"
            result.RootDisplayName = "TDO"

            ' Stays Nothing when no WebUID is given. Finalise then receives Nothing as the user
            ' name.
            Dim currentUserName As String = Nothing

            ' Set before any check, so even rejected calls count as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without WebUID returns at once with only Finalise's
                ' last flag set. Neither the cache nor the database is touched.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID IsNot Nothing Then
                    Dim securityStatus As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not securityStatus.Success Then
                        result.Finalise(currentUserName, Nothing, securityStatus.ExtendedErrorMessage)
                        Return result
                    End If

                    ' Reads the first row only, which assumes a successful security lookup returns
                    ' at least one row.
                    currentUserName = securityStatus.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' null out any items that are past the expiry date
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop runs once per item counted at the start. Each pass takes one item
                    ' and puts it back only if it has not expired. With the default queue
                    ' ordering, 3 items with 1 expired give 3 takes and 2 re-adds.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Try and find the first matching instance that is not past its expiry date
                For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
                    ' Both branches apply the same TaxReturnID test, so a truncated item matches
                    ' just like a full one. The descending expiry order makes the newest duplicate
                    ' win.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            result = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item matched, because the fresh
                ' item from the start has none.
                If result.MasterData Is Nothing Then

                    ' Found no cache record so create one and load
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit all come from per-procedure settings,
                    ' looked up only on a cache miss.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_AdvanceChildTaxCredit)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_AdvanceChildTaxCredit)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_AdvanceChildTaxCredit)

                    Dim connection As New Framework.Connection()
                    Dim cmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter()
                    Dim dt As New DataTable
                    Dim startTime As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        ' The hourglass is shown only when the database is actually queried.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception, so the catch blocks below
                        ' report it through Finalise.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                            }
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlAdaptor.SelectCommand = cmd
                        dt.BeginLoadData()
                        sqlAdaptor.Fill(dt)
                        dt.EndLoadData()

                        ' Example: MaxRows 500 and 620 returned rows keep the first 500 and set
                        ' IsMaxRows.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' Added before Finalise, and only after a successful Fill, so failed loads
                        ' are never cached.
                        CacheItemList.Add(result)

                        result.Finalise(currentUserName, startTime)
                    Catch ex As SqlException
                        ' SqlException goes in the fifth argument and other exceptions in the
                        ' fourth, which keeps the two kinds apart for Finalise.
                        result.Finalise(currentUserName, startTime, Nothing, Nothing, ex)

                    Catch ex As Exception
                        result.Finalise(currentUserName, startTime, Nothing, ex)

                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        sqlAdaptor.Dispose()
                    End Try

                    ' A failed load returns as is, skipping the max-rows handler and ApplyLinq.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                ' Also fires for cache hits on items that were truncated when first loaded.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' The caller receives what ApplyLinq returns for WebUID, for cached and fresh
                ' items alike.
                Return result.ApplyLinq(WebUID)

            Finally
                ' Runs on every path, including the early returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Saves the answer. TaxReturnID is sent InputOutput, and the procedure's value comes back
        ''' as ReturnValue. ClientID is used only for the row security check.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?, AdvanceChildTaxCreditYNAnswerID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim sqlParams As New List(Of SqlParameter)()
            Dim currentUserName As String = Nothing

            ' True when TaxReturnID has a value. It controls whether the stored row is read for
            ' comparison and picks change log type 2 over 1.
            Dim isNew As Boolean = TaxReturnID.HasValue
            ' Global default, which is replaced by the user's own flag when a WebUID is given.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Parameter names must match the procedure. "@TaxReturnID" is read back after
                ' execution.
                sqlParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                sqlParams.Add(ParameterHelper.CreateParameter("AdvanceChildTaxCreditYNAnswerID", SqlDbType.Int, ParameterDirection.Input, AdvanceChildTaxCreditYNAnswerID))
                sqlParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


                Dim result As ProcResult

                result = New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_AdvanceChildTaxCredit",
                    .RootName = "TaxReturn_AdvanceChildTaxCredit",
                    .Parameters = sqlParams,
                    .ProcType = ProcType.SAVE
                }

                ' Same rejection rule as Get for calls without WebUID while row security is on.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID.HasValue Then
                    Dim securityStatus As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not securityStatus.Success Then
                        result.Finalise(currentUserName, Nothing, securityStatus.ExtendedErrorMessage)
                        Return result
                    End If

                    currentUserName = securityStatus.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = securityStatus.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check that pairs the fixed id 561 with the user's role id. An empty
                    ' result means the role lacks full access.
                    securityStatus = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityStatus.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not securityStatus.Success Then
                        result.Finalise(currentUserName, Nothing, securityStatus.ExtendedErrorMessage)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(securityStatus.Data) Then
                        result.Finalise(currentUserName, Nothing, "The current user does not have role security permission to edit this data")
                        Return result
                    End If

                    ' Row-level check for ClientID and WebUID. An empty result rejects the save.
                    securityStatus = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not securityStatus.Success Then
                        result.Finalise(currentUserName, Nothing, securityStatus.ExtendedErrorMessage)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(securityStatus.Data) Then
                        result.Finalise(currentUserName, Nothing, "The current user does not have row security permission to edit this data")
                        Return result
                    End If
                End If

                ' Shown only once every security check has passed.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim changeLog As New DAL.Helpers.ChangeLogHelper(isNew, False, False)

                Dim TestTaxReturn As CacheItem = Nothing
                Dim TestTaxReturnID As Integer? = Nothing
                Dim TestUsername As String = Nothing
                Dim TestCreatedSourceAPIID As Integer? = Nothing
                Dim TestUpdatedSourceAPIID As Integer? = Nothing


                If hasChangeLog Then

                    If isNew Then
                        ' Reads the currently stored row through this data layer's Get, which may
                        ' serve it from cache, to provide the old values for comparison.
                        TestTaxReturn = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(TaxReturnID, WebUID)
                        If Not TestTaxReturn.Success Then
                            result.Finalise(Nothing, Nothing, TestTaxReturn.ExtendedErrorMessage)
                            Return result
                        End If
                        If GeneralHelpers.IsNotEmpty(TestTaxReturn.Data) Then
                            ' The old TaxReturnID and answer id are kept in these variables and
                            ' fed to Compare as the prior values.
                            TestCreatedSourceAPIID = TestTaxReturn.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            TestUpdatedSourceAPIID = TestTaxReturn.Data.Rows(0).Field(Of Integer?)(Fields.ADVANCECHILDTAXCREDITYNANSWERID)
                        End If
                    End If


                    ' When no row was read, the prior values stay Nothing and each field is
                    ' compared against Nothing.
                    changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TestCreatedSourceAPIID, Nothing, Nothing, False)

                    ' The display names of the new and old answers are looked up through YNAnswer.
                    ' SafeRows with ?. yields Nothing when no row comes back.
                    changeLog.Compare(Of Integer?)("Advance Child Tax Credit?", AdvanceChildTaxCreditYNAnswerID, TestUpdatedSourceAPIID, If(AdvanceChildTaxCreditYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, AdvanceChildTaxCreditYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(TestUpdatedSourceAPIID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, TestUpdatedSourceAPIID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If

                Dim connection As New Framework.Connection()
                Dim command As SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                Try

                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    command = New SqlCommand() With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_AdvanceChildTaxCredit),
                        .CommandText = result.ProcName
                    }

                    command.Parameters.AddRange(sqlParams.ToArray)
                    command.ExecuteNonQuery()

                    ' The procedure must return the key. A DBNull here raises an exception, which
                    ' is reported through Finalise instead of setting ReturnValue.
                    If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        result.ReturnValue = DirectCast(command.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    ' Outside web mode, records a database cache expiry marker for this save
                    ' procedure.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_AdvanceChildTaxCredit)
                    End If

                    result.Finalise(currentUserName, startTime)

                Catch ex As SqlException
                    result.Finalise(currentUserName, startTime, Nothing, Nothing, ex)

                Catch ex As Exception
                    result.Finalise(currentUserName, startTime, Nothing, ex)

                Finally
                    ' Runs in Finally, so related cache is expired even when the save fails.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Writes the change log only after a successful save that changed something.
                    ' It re-reads the saved row by ReturnValue to get TAXRETURNFULLNAME for the
                    ' entry.
                    If hasChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then
                        Dim TestResult As CacheItem = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(result.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isNew, 2, 1), changeLog.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(TestResult.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), TestTaxReturnID, TestUsername, Constants.Enums.DBChangeLogKey.TaxReturn_AdvanceChildTaxCredit, WebUID, Nothing, Nothing)
                    End If


                    connection?.CloseConn()
                    connection.Dispose()
                End Try

                Return result

            Finally
                ' Hides the hourglass on every path, including rejections made before it was
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
