Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxReturn_USCapitalGainNonProperty
''' <summary>
''' Serves TaxReturn_USCapitalGainNonProperty from an in-memory cache and runs its stored procedure only when no cached item can answer the request.
''' </summary>
Public Class API

    ''' <summary>
    ''' Credentials given to the constructor; each database call in Get and Save opens its own
    ''' connection with them.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection allows TryTake and Add from several threads at once, which the expiry
    ''' sweep in Get depends on. A loaded item is added only after its fill succeeds.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_USCapitalGainNonProperty"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. IDs are the tick counts taken when each
    ''' item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Count = 1 rather than Any, so if two items were loaded in the same tick, the ID is
            ' reported as not cached.
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Looks up the cache, loads from the database when nothing matches, then returns a filtered
    ''' copy. _taxReturnID is used only when TaxReturnID is Nothing, so when both are passed,
    ''' TaxReturnID wins.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing, Optional _taxReturnID As Integer? = Nothing) As CacheItem

        ' Some callers name the filter differently or pass flags that change nothing here.
        If TaxReturnID Is Nothing Then TaxReturnID = _taxReturnID
        ' This unloaded item becomes the new cache entry when no cached item matches. A MasterData
        ' of Nothing is what marks it as not yet loaded.
        Dim result As New CacheItem(TaxReturnID)
        result.ProcName = "usp_GetTaxReturn_USCapitalGainNonProperty"
        result.RootName = "TaxReturn_USCapitalGainNonProperty"
        result.RootDisplayName = "TaxReturn_USCapitalGainNonProperty"

        ' Stays Nothing when no WebUID is given, so Finalise then receives no user name.
        Dim securityUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' With row security on, a call without WebUID returns at once and reads neither the
            ' cache nor the database.
            If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                ' A failed user lookup ends the call with that lookup's message; on success, row 0
                ' is read as the user's row.
                Dim securityReturn = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityReturn.Success Then
                    result.Finalise(securityUserName, Nothing, securityReturn.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                securityUserName = securityReturn.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Expired items are removed before the lookup.
            For n = 1 To CacheItemList.Count
                ' The bound is read once, so each pass takes one item and re-adds it only if it is
                ' unexpired. With three cached items, there are three takes and at most three
                ' re-adds.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items with the latest expiry are tried first, so the most recently loaded match
            ' wins. A truncated item serves only identical parameters.
            For Each item In (From ci In CacheItemList
                                Order By ci.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If (Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)) Then
                        Continue For
                    End If
                Else
                    ' An untruncated item loaded without a TaxReturnID holds every row, so it
                    ' serves any request. One loaded for 42 serves 42 but is skipped for 43.
                    If item.TaxReturnID.HasValue AndAlso (Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)) Then
                        Continue For
                    End If
                End If
                ' The cached item itself becomes the result, so MasterData is set and the load
                ' below is skipped. ApplyLinq later gives the caller a separate table.
                result = item
                Exit For
            Next

            ' Reached with MasterData still Nothing only when no cached item matched.
            If result.MasterData Is Nothing Then

                ' The load time in ticks becomes the ID that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are all read from the settings for this
                ' procedure's DBProcData entry.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_USCapitalGainNonProperty)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_USCapitalGainNonProperty)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_USCapitalGainNonProperty)
                Dim cn As New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim enterDateTime = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    ' Invoked only if a handler is set; the outer Finally hides it on every exit.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as a plain Exception carrying the connection error,
                    ' so the generic Catch records it.
                    If Not cn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = result.QueryTimeout
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill; EndLoadData restores them and checks the constraints.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows 500, 620 returned rows set IsMaxRows and keep the first 500;
                    ' exactly 500 rows are kept whole and not flagged.
                    If (dt.Rows.Count > result.MaxRows) Then
                        result.IsMaxRows = True
                        dt = (From row In dt).Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' The item is cached only after the fill succeeds.
                    CacheItemList.Add(result)
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    ' SQL errors and other errors are passed to different Finalise arguments.
                    ' Either way, the item was never added to the cache.
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, sqlException, False)
                Catch ex As Exception
                    result.Finalise(securityUserName, enterDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the fill succeeded or failed.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try
                ' A failed load returns the unfiltered, uncached item straight away, without
                ' ApplyLinq.
                If Not result.Success Then
                    Return result
                End If
            End If

            ' The handler is told about truncation whether the truncated item was just loaded or
            ' came from the cache.
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' The caller receives a new CacheItem with its own table, filtered to the requested
            ' values.
            Return result.ApplyLinq(WebUID)
        Finally
            ' Runs on every return, including the early ones that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one TaxReturn_USCapitalGainNonProperty row. Passing a TaxReturnID means modify; Nothing means insert. The
    ''' procedure hands back the saved ID through the InputOutput parameter.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, USCapitalGainNonPropertyYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim parameterList As New List(Of SqlParameter)
        Dim userName As String = Nothing
        ' Insert or modify is decided only by whether TaxReturnID is Nothing.
        Dim isModify As Boolean = TaxReturnID IsNot Nothing
        ' The global setting is only the default; when a WebUID is given, the user's own
        ' HASCHANGELOG flag replaces it.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' InputOutput lets the procedure write the saved ID back into this parameter, which is
            ' read after ExecuteNonQuery.
            parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameterList.Add(ParameterHelper.CreateParameter("USCapitalGainNonPropertyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USCapitalGainNonPropertyYNAnswerID))
            parameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim procResult As New ProcResult With {
                .ProcName = "usp_SaveTaxReturn_USCapitalGainNonProperty",
                .RootName = "TaxReturn_USCapitalGainNonProperty",
                .Parameters = parameterList,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Same early exit as Get: with row security on, a save without WebUID neither checks
            ' access nor writes.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return procResult
            End If

            ' Without a WebUID and with row security off, the user lookup and the role and row
            ' checks are all skipped.
            If WebUID IsNot Nothing Then
                Dim dbUserSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUserSecurity.Success Then
                    procResult.Finalise(userName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                ' Row 0 of the user lookup supplies the name, the change-log flag and the role ID
                ' used below.
                userName = dbUserSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = dbUserSecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                'ROLE SECURITY
                dbUserSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserSecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                ' A failed role lookup ends the save with its message. An empty table means the
                ' role lacks full access.
                If Not dbUserSecurity.Success Then
                    procResult.Finalise(userName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                    procResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return procResult
                End If

                'ROW SECURITY
                dbUserSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                ' Row security is checked against ClientID, which is Nothing when the caller omits
                ' it.
                If Not dbUserSecurity.Success Then
                    procResult.Finalise(userName, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If
                If GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
                    procResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return procResult
                End If
            End If

            ' Shown only once every security check has passed.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLog As New ChangeLogHelper(isModify)
            Dim existingTaxReturnID As Integer? = Nothing
            Dim existingUSCapitalGainNonPropertyYNAnswerID As Integer? = Nothing
            ' For a modify, the current row is read back through this silo's Get, which may be
            ' served from the cache. For an insert, the existing values stay Nothing, so the new
            ' values are compared against Nothing.
            If hasChangeLog Then
                If isModify Then
                    Dim existing = RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.Get(TaxReturnID, WebUID)
                    If Not existing.Success Then
                        ' If the current row cannot be read, the save is not attempted.
                        procResult.Finalise(userName, Nothing, existing.ExtendedErrorMessage)
                        Return procResult
                    End If
                    ' When no current row is found, the existing values stay Nothing.
                    If GeneralHelpers.IsNotEmpty(existing.Data) Then
                    existingTaxReturnID = existing.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                    existingUSCapitalGainNonPropertyYNAnswerID = existing.Data.Rows(0).Field(Of Integer?)(Fields.USCAPITALGAINNONPROPERTYYNANSWERID)
                    End If
                End If
                changeLog.Compare("TaxReturnID", TaxReturnID, existingTaxReturnID)
                changeLog.Compare("USCapitalGainNonPropertyYNAnswerID", USCapitalGainNonPropertyYNAnswerID, existingUSCapitalGainNonPropertyYNAnswerID)
            End If

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                ' The timeout comes from the save procedure's own settings, not from the Get
                ' procedure's.
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_USCapitalGainNonProperty),
                    .CommandText = procResult.ProcName
                }
                cmd.Parameters.AddRange(parameterList.ToArray)
                cmd.ExecuteNonQuery()

                ' A null output ID after execution is turned into an exception, so the save is
                ' reported as failed.
                If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                End If
                ' For an insert, this holds the newly created ID.
                procResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value
                ' Web processes skip DBWebCacheExpiry.Save.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_USCapitalGainNonProperty)
                procResult.Finalise(userName, startTicks)
            Catch ex As SqlException
                procResult.Finalise(userName, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(userName, startTicks, , ex)
            Finally
                ' Related caches are expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The action code is 2 for a modify and 1 for an insert.
                If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
                    ' Written only after a successful save that changed something. The full name
                    ' is re-read through Get by the saved ID; the ?. leaves it Nothing when no row
                    ' comes back.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isModify, 2, 1), changeLog.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.Get(procResult.ReturnValue, WebUID).Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), Nothing, Nothing, 16868, WebUID, Nothing)
                End If
                ' Runs after the cache expiry and change log, whether or not the command
                ' succeeded.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' Every failure after the parameters are built is recorded on procResult rather than
            ' thrown.
            Return procResult
        Finally
            ' Runs on every return, including the security-check exits.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
