' Reads and saves the US self-employment answer of a tax return through two stored procedures,
' keeping read results in an in-memory cache held by each API instance. Get resolves the caller's
' user, drops expired cache entries, and either reuses a cached item with the same TaxReturnID or
' fills a new one from usp_GetTaxReturn_USSelfEmployment, then returns ApplyLinq for the WebUID.
' Save checks user, role and row permissions, builds a change-log comparison from a fresh Get when
' editing, runs usp_SaveTaxReturn_USSelfEmployment and returns the resulting TaxReturnID. Both
' methods show the DAL hourglass while working and hide it in a Finally block.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_USSelfEmployment
Public Class API

#Region "Declarations"
    ''' <summary>
    ''' Server, database, user name and password used to open the connection in both Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Properties"
    ''' <summary>
    ''' Cached Get results; Get rotates entries through this collection to drop expired ones and
    ''' adds each newly filled result.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_USSelfEmployment"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id, so no entry or duplicate entries
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' TaxReturnID is matched against cached items with GeneralHelpers.ExactMatch and is also
    ''' handed to the new CacheItem, whose SQLParameters feed the procedure.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim result As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxReturn_USSelfEmployment", .RootName = "TaxReturn_USSelfEmployment", .RootDisplayName = "TDO"}
        Dim compositeUsername As String = Nothing
        ' Activity time is recorded before any early return.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without WebUID is finalised with its last argument True
            ' and returned without running any query.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                ' A failed user lookup returns its extended error message; otherwise the composite
                ' username is read from the first row and passed to every later Finalise call.
                Dim dbUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    result.Finalise(compositeUsername, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                compositeUsername = dbUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Count is read once, so each entry present at the start is taken once and re-added
            ' only if not yet expired; for example, with three entries of which one has expired,
            ' three are taken and two are put back.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            ' Ordering by newest expiry first means the entry with the latest ExpiryDateTime wins
            ' when several share the TaxReturnID.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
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

            ' A cache hit already has MasterData, so this block runs only on a miss; the new item
            ' gets its id from the current ticks and its timeout, cache lifetime and row cap from
            ' per-procedure settings.
            If result.MasterData Is Nothing Then
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_USSelfEmployment)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_USSelfEmployment)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_USSelfEmployment)

                Dim conn As New Connection
                Dim sqlCmd As SqlCommand
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim start As Long = Date.Now.Ticks

                result.Parameters = result.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke

                    ' An open failure becomes a general Exception carrying the connection error,
                    ' which the second Catch turns into a failed result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    sqlCmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCmd
                    dt.BeginLoadData()
                    sqlDataAdapter.Fill(dt)
                    dt.EndLoadData()

                    ' Rows beyond the cap are cut off and the item is flagged; for example, with
                    ' MaxRows 500 and 750 rows returned, IsMaxRows becomes True and only the first
                    ' 500 rows are kept.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt

                    ' The item is cached before Finalise, and only when the fill succeeded; failed
                    ' fills jump to a Catch and are never added.
                    CacheItemList.Add(result)
                    result.Finalise(compositeUsername, start)

                Catch ex As SqlException
                    ' SQL errors go into a different Finalise argument than other exceptions.
                    result.Finalise(compositeUsername, start, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(compositeUsername, start, Nothing, ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' A failed fill is returned as it is, without ApplyLinq or the max-rows handler.
                If Not result.Success Then
                    Return result
                End If
            End If
            ' The max-rows handler runs for capped items whether they were just filled or came
            ' from the cache.
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If

            Return result.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' A TaxReturnID value marks an edit and Nothing an insert; ClientID is used only for the
    ''' row-security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, USSelfEmploymentYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim sqlParams As New List(Of SqlParameter)
        Dim result As ProcResult
        Dim compositeUsername As String = Nothing
        Dim isEdit As Boolean = TaxReturnID.HasValue
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput lets the procedure write back the id, which is read after execution and
            ' becomes ReturnValue.
            sqlParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            sqlParams.Add(ParameterHelper.CreateParameter("USSelfEmploymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USSelfEmploymentYNAnswerID))
            sqlParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            result = New ProcResult() With {.ProcName = "usp_SaveTaxReturn_USSelfEmployment", .RootName = "TaxReturn_USSelfEmployment", .Parameters = sqlParams, .ProcType = Enums.ProcType.SAVE}

            ' Same row-security rule as in Get: without WebUID nothing is checked or saved.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim dbUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    result.Finalise(compositeUsername, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                compositeUsername = dbUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The user's own HasChangeLog flag replaces the value read from RENNONOR.
                hasChangeLog = dbUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Role access is checked with the fixed value 561 and the user's role id; empty
                ' data means the role may not edit.
                dbUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUser.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not dbUser.Success Then
                    result.Finalise(compositeUsername, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                ElseIf GeneralHelpers.IsEmpty(dbUser.Data) Then
                    result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
                ' Row security is checked for the given ClientID; empty data means the user may
                ' not edit that row.
                dbUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not dbUser.Success Then
                    result.Finalise(compositeUsername, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                ElseIf GeneralHelpers.IsEmpty(dbUser.Data) Then
                    result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLogHelper As New ChangeLogHelper(isEdit, False, False)
            Dim changeLogReadResult As CacheItem = Nothing
            Dim ChangeLogMasterRecordID As Integer? = Nothing
            Dim changeLogDescription As String = Nothing
            Dim prevTaxReturnID As Integer? = Nothing
            Dim prevUSSelfEmploymentYNAnswerID As Integer? = Nothing

            ' When change logging is on, an edit first reads the stored values through the
            ' DataLayer's TaxReturn_USSelfEmployment Get, which may be served from its cache; an
            ' insert compares against Nothing.
            If hasChangeLog Then
                If isEdit Then
                    'EDIT / DELETE
                    changeLogReadResult = RENNONOR.DataLayer.TaxReturn_USSelfEmployment.Get(TaxReturnID, WebUID)
                    If Not changeLogReadResult.Success Then
                        result.Finalise(Nothing, Nothing, changeLogReadResult.ExtendedErrorMessage)
                        Return result
                    ElseIf GeneralHelpers.IsNotEmpty(changeLogReadResult.Data) Then
                        'Load ChangeLog Data
                        prevTaxReturnID = changeLogReadResult.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        prevUSSelfEmploymentYNAnswerID = changeLogReadResult.Data.Rows(0).Field(Of Integer?)(Fields.USSELFEMPLOYMENTYNANSWERID)
                    End If
                End If
                changeLogHelper.Compare("TaxReturnID", TaxReturnID, prevTaxReturnID)
                ' Besides the ids, the YNAnswer names of the new and previous answers are looked
                ' up so the change text can show readable values; SafeRows with ?. yields Nothing
                ' when no row is found.
                changeLogHelper.Compare("US Self-Employment Income?", USSelfEmploymentYNAnswerID, prevUSSelfEmploymentYNAnswerID, If(USSelfEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USSelfEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(prevUSSelfEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, prevUSSelfEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
            End If

            Dim conn As New Connection
            Dim sqlCmd As SqlCommand
            Dim start As Long = DateTime.Now.Ticks
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                sqlCmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_USSelfEmployment), .CommandText = result.ProcName}
                sqlCmd.Parameters.AddRange(sqlParams.ToArray)
                sqlCmd.ExecuteNonQuery()

                ' A null output id counts as a failure even if the procedure itself did not raise
                ' an error.
                If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                result.ReturnValue = sqlCmd.Parameters("@TaxReturnID").Value

                ' Outside the web, the save is recorded through DBWebCacheExpiry for this
                ' procedure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_USSelfEmployment)
                result.Finalise(compositeUsername, start)

            Catch ex As SqlException
                result.Finalise(compositeUsername, start, Nothing, Nothing, ex)
            Catch ex As Exception
                result.Finalise(compositeUsername, start, Nothing, ex)
            Finally
                ' Related cache is expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The change log is written only after a successful save with real changes,
                ' re-reading the record to get its full name; the action is 2 for an edit and 1
                ' for an insert.
                If hasChangeLog AndAlso result.Success AndAlso changeLogHelper.HasChanges Then
                    Dim ChangeLogResult As CacheItem = RENNONOR.DataLayer.TaxReturn_USSelfEmployment.Get(result.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), changeLogHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(ChangeLogResult.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ChangeLogMasterRecordID, changeLogDescription, Enums.DBChangeLogKey.TaxReturn_USSelfEmployment, WebUID, Nothing, Nothing)
                End If
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' On success ReturnValue holds the saved TaxReturnID; on failure the result carries
            ' the error set by Finalise.
            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace
