' Reads and saves a tax return's non-US dividend answer through stored procedures and keeps
' fetched result sets in an in-memory list of CacheItem objects. Get checks the caller's user
' record, drops expired entries, and then either reuses a matching entry or fills a new one from
' the database. It returns the item after passing it through ApplyLinq with the WebUID. Save runs
' role and row security checks and can record before and after values for the change log. It then
' executes the save procedure and reads the tax return ID back. Database and connection errors are
' recorded through Finalise instead of being thrown.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSDividend
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_NonUSDividend
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' A thread-safe collection, which Get drains and refills when it prunes expired entries.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_NonUSDividend"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached entry carries the id, so no match and a
                ' duplicate both give False. IDs come from Date.Now.Ticks when an entry is filled.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property
        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Returns the result set for TaxReturnID, taken from cache when an unexpired entry matches
        ''' and otherwise from usp_GetTaxReturn_NonUSDividend.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                                Optional WebUID As Integer? = Nothing) As CacheItem

            Dim item As New CacheItem(TaxReturnID) With
                {
                    .ProcName = "usp_GetTaxReturn_NonUSDividend",
                    .RootName = "TaxReturn_NonUSDividend",
                    .RootDisplayName = "TDO"
                }

            Dim CurrentUserCompositeUserName As String = Nothing

            ' Stamped before any check, so even refused calls count as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without a user gets an item finalised with its last
                ' flag set and no data. Neither the cache nor the database is touched.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                    Return item
                End If

                If WebUID IsNot Nothing Then

                    Dim dbuserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    ' A failed user lookup ends the call with that lookup's error text. On
                    ' success, the first row's composite user name is passed to Finalise on every
                    ' later outcome.
                    If Not dbuserCacheItem.Success Then
                        item.Finalise(CurrentUserCompositeUserName, Nothing, dbuserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)

                        Return item
                    End If

                    CurrentUserCompositeUserName = dbuserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If

                ' Each entry is taken once, using the count at the start, and re-added only if it
                ' is still unexpired. One pass therefore leaves only live entries, in rotated
                ' order. An entry that expires exactly now is dropped.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Entries with the latest expiry are checked first, so when several match the
                ' TaxReturnID the one filled last is reused. A truncated entry (IsMaxRows) is
                ' matched the same way as a complete one.
                For Each temp In CacheItemList.OrderByDescending(Function(item2) item2.ExpiryDateTime)
                    If temp.IsMaxRows Then
                        If Helpers.GeneralHelpers.ExactMatch(temp.TaxReturnID, TaxReturnID) Then
                            item = temp
                            Exit For
                        Else
                        End If
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(temp.TaxReturnID, TaxReturnID) Then
                            item = temp
                            Exit For
                        End If
                    End If
                Next

                ' A new item has no MasterData, while a reused entry already has it, so this
                ' branch runs only on a cache miss.
                If item.MasterData Is Nothing Then

                    ' The ticks value becomes the entry's ID for CacheExists. The timeout, expiry
                    ' and row limit come from per-procedure settings.
                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_NonUSDividend)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_NonUSDividend)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_NonUSDividend)

                    Dim c As New Framework.Connection
                    Dim sqlCMD As SqlCommand
                    Dim sqlADAP As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks

                    item.Parameters = item.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying the connection's
                        ' error text, so it is finalised like any other failure below.
                        If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(c.ConnectionError)
                        End If

                        sqlCMD = New SqlCommand With {.Connection = c.Conn,
                           .CommandType = CommandType.StoredProcedure,
                           .CommandTimeout = item.QueryTimeout,
                           .CommandText = item.ProcName}

                        sqlCMD.Parameters.AddRange(item.SQLParameters.ToArray)

                        sqlADAP.SelectCommand = sqlCMD

                        ' BeginLoadData suspends constraint checks and index upkeep while the
                        ' adapter fills the table.
                        dt.BeginLoadData()
                        sqlADAP.Fill(dt)
                        dt.EndLoadData()

                        Dim fullCount As Integer = dt.Rows.Count

                        ' Keeps only the first MaxRows rows. For example, with MaxRows 500 and 750
                        ' rows returned, 500 are kept and IsMaxRows is set.
                        If fullCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        ' Only a successful fill reaches the cache. A failed query skips these
                        ' lines, is not cached, and is returned below before ApplyLinq.
                        item.MasterData = dt
                        CacheItemList.Add(item)

                        item.Finalise(CurrentUserCompositeUserName, start, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        item.Finalise(CurrentUserCompositeUserName, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(CurrentUserCompositeUserName, start, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released even after an exception.
                        If c IsNot Nothing Then c.CloseConn()

                        c.Dispose()
                        sqlADAP.Dispose()

                    End Try

                    If Not item.Success Then
                        Return item

                    End If

                End If

                ' Raised for cache hits as well as fresh fills, because a reused truncated entry
                ' keeps IsMaxRows.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                ' The caller receives what ApplyLinq returns for the cached or newly filled item
                ' and the caller's WebUID.
                Return item.ApplyLinq(WebUID)

            Finally
                ' Hide is invoked on every exit, including early returns that never showed the
                ' hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
        ''' <summary>
        ''' Inserts or updates the tax return's non-US dividend answer. A Nothing TaxReturnID means
        ''' an insert, and the procedure's output TaxReturnID becomes ReturnValue. ClientID is used
        ''' only in the row security check.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?, ByVal NonUSDividendYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim params As New List(Of SqlParameter)
            Dim procResult As ProcResult
            Dim CurrentUserCompositeUserName As String = Nothing

            ' IsUpdate decides whether before-values are read and whether the change log entry
            ' gets 2 or 1.
            Dim IsUpdate As Boolean = TaxReturnID IsNot Nothing
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' InputOutput lets the procedure hand back the ID, which is read after
                ' ExecuteNonQuery.
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                params.Add(Helpers.ParameterHelper.CreateParameter("NonUSDividendYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSDividendYNAnswerID))
                params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                procResult = New ProcResult With
                   {
                      .ProcName = "usp_SaveTaxReturn_NonUSDividend",
                      .RootName = "TaxReturn_NonUSDividend",
                      .Parameters = params,
                      .ProcType = Enums.ProcType.SAVE
                   }

                ' Same refusal as in Get: with row security on and no user, the result is
                ' finalised with its last flag set and nothing is saved.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If

                If WebUID IsNot Nothing Then

                    Dim dbuserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    Dim DALSecurityCacheItem As Framework.CacheItem

                    If Not dbuserCacheItem.Success Then
                        procResult.Finalise(CurrentUserCompositeUserName, Nothing, dbuserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    CurrentUserCompositeUserName = dbuserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' For a known user, the user's own HASCHANGELOG setting replaces the global
                    ' RENNONOR.HasChangeLog.
                    HasChangeLog = dbuserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check: 561 is passed together with the user's role ID. A failed lookup
                    ' or an empty result refuses the save.
                    DALSecurityCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbuserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not DALSecurityCacheItem.Success Then
                        procResult.Finalise(CurrentUserCompositeUserName, Nothing, DALSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    If GeneralHelpers.IsEmpty(DALSecurityCacheItem.Data) Then
                        procResult.Finalise(CurrentUserCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' Row check for ClientID and the user. An empty result means the user may not
                    ' edit this client's data.
                    DALSecurityCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not DALSecurityCacheItem.Success Then
                        procResult.Finalise(CurrentUserCompositeUserName, Nothing, DALSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    If GeneralHelpers.IsEmpty(DALSecurityCacheItem.Data) Then
                        procResult.Finalise(CurrentUserCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                End If

                ' Shown only after every refusal has passed, although the outer Finally calls Hide
                ' on all paths.
                RENNONOR.ShowDALHourGlass?.Invoke()


                Dim CL As New ChangeLogHelper(IsUpdate, False, False)
                Dim ExCacheItem As CacheItem = Nothing

                Dim ClientID_EX As Integer? = Nothing
                Dim ClientName_EX As String = Nothing
                Dim TaxReturnID_EX As Integer? = Nothing

                Dim NonUSDividendYNAnswerID_EX As Integer? = Nothing

                ' Before-values are read ahead of the save so they reflect the stored state, not
                ' the new answer.
                If HasChangeLog Then
                    'for every column get and fill the before values 
                    If IsUpdate Then
                        ' This goes through Get, so the before-values may come from a cached
                        ' entry. A failed read aborts the save with that error.
                        ExCacheItem = RENNONOR.DataLayer.TaxReturn_NonUSDividend.Get(TaxReturnID, WebUID)
                        If Not ExCacheItem.Success Then
                            procResult.Finalise(Nothing, Nothing, ExCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        End If
                        If GeneralHelpers.IsNotEmpty(ExCacheItem.Data) Then
                            TaxReturnID_EX = ExCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            NonUSDividendYNAnswerID_EX = ExCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.NONUSDIVIDENDYNANSWERID)
                        End If
                    End If


                    ' Each Compare gets the new and old value plus display text. Answer IDs are
                    ' shown by their YNAnswer names, which are looked up only when the ID is not
                    ' Nothing. On an insert the old values stay Nothing.
                    CL.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnID_EX, Nothing, Nothing, False)
                    CL.Compare(Of Integer?)("Non-US Dividend Income?", NonUSDividendYNAnswerID, NonUSDividendYNAnswerID_EX, If(NonUSDividendYNAnswerID Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, NonUSDividendYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(NonUSDividendYNAnswerID_EX Is Nothing, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, NonUSDividendYNAnswerID_EX, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                End If

                Dim c As New Framework.Connection
                Dim sqlCMD As SqlCommand
                Dim start As Long = Date.Now.Ticks

                Try
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(c.ConnectionError)
                    End If

                    sqlCMD = New SqlCommand With {.Connection = c.Conn,
                       .CommandType = CommandType.StoredProcedure,
                       .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_NonUSDividend),
                       .CommandText = procResult.ProcName}

                    sqlCMD.Parameters.AddRange(params.ToArray)

                    sqlCMD.ExecuteNonQuery()

                    ' A DBNull output means the procedure gave no ID. The exception raised here is
                    ' caught below and finalises the result as failed.
                    If sqlCMD.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        procResult.ReturnValue = CType(sqlCMD.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    ' Outside the web host the save is also recorded through DBWebCacheExpiry for
                    ' this procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_NonUSDividend)

                    procResult.Finalise(CurrentUserCompositeUserName, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(CurrentUserCompositeUserName, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(CurrentUserCompositeUserName, start, Nothing, ex, Nothing, False)
                Finally
                    ' Expiry runs in Finally, so related cache is expired even when the save
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Logged only when change logging applies, the save succeeded and Compare
                    ' found differences. The saved row is fetched by the returned ID for
                    ' TAXRETURNFULLNAME, and the entry gets 2 for an update or 1 for an insert.
                    If HasChangeLog AndAlso procResult.Success AndAlso CL.HasChanges Then
                        Dim taxreturnexCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSDividend.Get(procResult.ReturnValue, WebUID)

                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), CL.ChangeText, procResult.ReturnValue, taxreturnexCacheItem.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ClientID_EX, ClientName_EX, Enums.DBChangeLogKey.TaxReturn_NonUSDividend, WebUID, Nothing, Nothing)
                    End If

                    If c IsNot Nothing Then c.CloseConn()
                    c.Dispose()

                End Try

                Return procResult

            Finally
                ' Runs on every exit from Save, including refusals that returned before the
                ' hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
    End Class
End Namespace
