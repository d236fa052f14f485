' Reads and saves a tax return's non-US private pension answer and notes through stored
' procedures, and keeps read results in an in-memory cache held by each API instance. Get checks
' row security and looks up the caller's composite username. It then drops expired cache entries
' and reuses the newest cached item with a matching TaxReturnID, or runs the read procedure, caps
' the rows and caches the table. Each successful result is then filtered for the user through
' ApplyLinq. Save checks role and row permissions, compares new values against those Get returns
' to build a change log, runs the save procedure, reads back the TaxReturnID output and expires
' save-related caches.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSPrivatePension

Public Class API
    ''' <summary>
    ''' These are the server, database and login used for every connection this instance opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' This is a thread-safe store of read results: Get prunes and searches it, and adds each newly
    ''' fetched item.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSPrivatePension"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The result is True only when exactly one cached item has this ID, so no match and duplicate
    ''' matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The returned item's Success and errors are set through Finalise. After a cache hit or a
    ''' successful query, the caller receives the copy made by ApplyLinq, not the cached object.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim res As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxReturn_NonUSPrivatePension",
            .RootName = "TaxReturn_NonUSPrivatePension",
            .RootDisplayName = "TDO"}
        Dim CompositeUsername As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' With row security on, a call without a WebUID is finalised with the last flag True
            ' and returns before any data is read.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                res.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return res
            End If

            ' The composite username is used only in Finalise. A failed user lookup ends the call
            ' with that lookup's error message.
            If WebUID IsNot Nothing Then
                Dim lookupDBUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not lookupDBUser.Success Then
                    res.Finalise(CompositeUsername, Nothing, lookupDBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return res
                End If
                CompositeUsername = lookupDBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Each entry present at the start is taken out once and put back only if its expiry is
            ' still in the future, so expired items leave the cache.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Items are ordered by latest expiry first, so the most recently cached match wins.
            ' Both branches need the same ExactMatch on TaxReturnID, so IsMaxRows does not change
            ' which item is chosen.
            For Each cachedItem As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        res = cachedItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        res = cachedItem
                        Exit For
                    End If
                End If
            Next
            ' MasterData is still Nothing only when no cached item was chosen, and res is then the
            ' fresh item built above.
            If res.MasterData Is Nothing Then
                ' The current time in ticks becomes the item's ID, which CacheExists searches for.
                res.CacheItemID = Date.Now.Ticks
                res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_NonUSPrivatePension)
                res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_NonUSPrivatePension)
                res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_NonUSPrivatePension)
                Dim currentConnection As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                Dim masterData As New DataTable
                ' The start time in ticks is passed to Finalise together with the outcome.
                Dim executionMS As Long = Date.Now.Ticks
                res.Parameters = res.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    If Not currentConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(currentConnection.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = currentConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = res.QueryTimeout,
                        .CommandText = res.ProcName
                    }
                    ' Reading SQLParameters again builds new SqlParameter objects rather than
                    ' reusing those stored in res.Parameters.
                    sqlCmd.Parameters.AddRange(res.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCmd
                    ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                    ' constraint checks while Fill loads the rows.
                    masterData.BeginLoadData()
                    sqlDataAdapter.Fill(masterData)
                    masterData.EndLoadData()

                    Dim activeRowCount As Integer = masterData.Rows.Count
                    ' Only the first MaxRows rows are kept and the item is flagged. For example,
                    ' with MaxRows 1000 and 1500 rows returned, 1000 rows are kept and IsMaxRows
                    ' is True.
                    If activeRowCount > res.MaxRows Then
                        res.IsMaxRows = True
                        masterData = masterData.AsEnumerable().Take(res.MaxRows).CopyToDataTable
                    End If
                    res.MasterData = masterData

                    ' Only a fetch that got this far is cached, so failed reads never enter the
                    ' cache. The cached table is unfiltered, and per-user filtering happens on
                    ' each return.
                    CacheItemList.Add(res)

                    res.Finalise(CompositeUsername, executionMS, Nothing, Nothing, Nothing, False)
                Catch e1 As SqlClient.SqlException
                    ' SQL errors and other exceptions go to different Finalise arguments. Neither
                    ' is rethrown, so the caller sees failures only through res.
                    res.Finalise(CompositeUsername, executionMS, Nothing, Nothing, e1, False)
                Catch e2 As Exception
                    res.Finalise(CompositeUsername, executionMS, Nothing, e2, Nothing, False)
                Finally
                    ' The connection is closed and disposed, and the adapter disposed, on success
                    ' and failure alike.
                    If currentConnection IsNot Nothing Then currentConnection.CloseConn()
                    currentConnection.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' A failed fetch is returned as it is, without ApplyLinq or the max-rows handler.
                If Not res.Success Then
                    Return res
                End If
            End If

            ' The host's max-rows handler runs for cached and freshly read items alike whenever
            ' the row cap was hit.
            If res.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(res)
            End If

            Return res.ApplyLinq(WebUID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' ReturnValue is set from the procedure's TaxReturnID output. A Nothing TaxReturnID marks a
    ''' new record and any value marks an edit, which decides how the change log is built and
    ''' labelled.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, NonUSPrivatePensionYNAnswerID As Integer?, NonUSPrivatePensionNotes As String, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim CompositeUsername As String = Nothing
        Dim IsEdit As Boolean = TaxReturnID IsNot Nothing
        ' This starting value is replaced by the user's own HASCHANGELOG flag whenever a WebUID is
        ' given.
        Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' TaxReturnID is InputOutput so the procedure can hand back the ID, which is read
            ' after execution.
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("NonUSPrivatePensionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSPrivatePensionYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("NonUSPrivatePensionNotes", SqlDbType.VarChar, ParameterDirection.Input, NonUSPrivatePensionNotes))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim res As New ProcResult() With {
                .ProcName = "usp_SaveTaxReturn_NonUSPrivatePension",
                .RootName = "TaxReturn_NonUSPrivatePension",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.SAVE
            }
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                res.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return res
            End If

            If WebUID IsNot Nothing Then
                Dim lookupDBUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not lookupDBUser.Success Then
                    res.Finalise(CompositeUsername, Nothing, lookupDBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return res
                End If
                CompositeUsername = lookupDBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                HasChangeLog = lookupDBUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' An empty result from this role query means the user's role lacks access, and the
                ' save is refused before any database write.
                lookupDBUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, lookupDBUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not lookupDBUser.Success Then
                    res.Finalise(CompositeUsername, Nothing, lookupDBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return res
                End If
                If GeneralHelpers.IsEmpty(lookupDBUser.Data) Then
                    res.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return res
                End If
                ' This checks row security for the given ClientID, and an empty result refuses the
                ' save.
                lookupDBUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not lookupDBUser.Success Then
                    res.Finalise(CompositeUsername, Nothing, lookupDBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return res
                End If
                If GeneralHelpers.IsEmpty(lookupDBUser.Data) Then
                    res.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return res
                End If
            End If

            ' The hourglass is shown only after every permission check has passed, while the outer
            ' Finally hides it on every exit.
            RENNONOR.ShowDALHourGlass?.Invoke

            Dim changeLog As New ChangeLogHelper(IsEdit, False, False)
            Dim currentTaxReturn_NonUSPrivatePensionData As CacheItem = Nothing
            Dim CurrentClientID As Integer? = Nothing
            Dim CurrentClientPropID As String = Nothing
            Dim CurrentTaxReturnID As Integer? = Nothing
            Dim CurrentNonUSPrivatePensionYNAnswerID As Integer? = Nothing
            Dim CurrentNonUSPrivatePensionNotes As String = Nothing
            ' For an edit, the old values come from Get, which may be served from the cache. For a
            ' new record, each field is compared against Nothing.
            If HasChangeLog Then
                If IsEdit Then
                    currentTaxReturn_NonUSPrivatePensionData = RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.Get(TaxReturnID, WebUID)
                    If Not currentTaxReturn_NonUSPrivatePensionData.Success Then
                        res.Finalise(Nothing, Nothing, currentTaxReturn_NonUSPrivatePensionData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return res
                    End If
                    If GeneralHelpers.IsNotEmpty(currentTaxReturn_NonUSPrivatePensionData.Data) Then
                        CurrentTaxReturnID = currentTaxReturn_NonUSPrivatePensionData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        CurrentNonUSPrivatePensionYNAnswerID = currentTaxReturn_NonUSPrivatePensionData.Data.Rows(0).Field(Of Integer?)(Fields.NONUSPRIVATEPENSIONYNANSWERID)
                        CurrentNonUSPrivatePensionNotes = currentTaxReturn_NonUSPrivatePensionData.Data.Rows(0).Field(Of String)(Fields.NONUSPRIVATEPENSIONNOTES)
                    End If
                End If
                changeLog.Compare("TaxReturnID", TaxReturnID, CurrentTaxReturnID, Nothing, Nothing, False)
                ' YNAnswer names are looked up for both IDs so the log shows answer text. SafeRows
                ' with ?. yields Nothing when no row is found.
                changeLog.Compare(
                   "Non-US Private Retirement/Pension?",
                   NonUSPrivatePensionYNAnswerID,
                   CurrentNonUSPrivatePensionYNAnswerID,
                   If(NonUSPrivatePensionYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSPrivatePensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                   If(CurrentNonUSPrivatePensionYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CurrentNonUSPrivatePensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                   False
                )
                changeLog.Compare("Non-US Private Pension Notes", NonUSPrivatePensionNotes, CurrentNonUSPrivatePensionNotes, Nothing, Nothing, False)
            End If

            Dim currentConnection As New Framework.Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim executionMS As Long = Date.Now.Ticks

            Try
                If Not currentConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(currentConnection.ConnectionError)
                End If

                sqlCmd = New SqlClient.SqlCommand With {
                    .Connection = currentConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_NonUSPrivatePension),
                    .CommandText = res.ProcName
                }
                sqlCmd.Parameters.AddRange(params.ToArray)
                sqlCmd.ExecuteNonQuery()

                ' A DBNull output is turned into an exception, which the handler below reports as
                ' a failed result.
                If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                End If
                res.ReturnValue = sqlCmd.Parameters("@TaxReturnID").Value

                ' Only non-web callers record a cache-expiry entry for this procedure.
                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_NonUSPrivatePension)
                End If
                res.Finalise(CompositeUsername, executionMS, Nothing, Nothing, Nothing, False)
            Catch e1 As SqlClient.SqlException
                res.Finalise(CompositeUsername, executionMS, Nothing, Nothing, e1, False)
            Catch e2 As Exception
                res.Finalise(CompositeUsername, executionMS, Nothing, e2, Nothing, False)
            Finally
                ' Related caches are expired whether or not the save succeeded.
                CacheExpiry.ExpireSaveRelatedCache()
                If HasChangeLog AndAlso res.Success AndAlso changeLog.HasChanges Then
                    ' The saved record is read again after the caches were expired, to fetch its
                    ' full name for the log. IsEdit selects 2 for an edit and 1 for a new record.
                    Dim changeLogCurrentTaxReturn_NonUSPrivatePensionData As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.Get(res.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsEdit, 2, 1), changeLog.ChangeText, res.ReturnValue, GeneralHelpers.SafeRows(changeLogCurrentTaxReturn_NonUSPrivatePensionData.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), CurrentClientID, CurrentClientPropID, Enums.DBChangeLogKey.TaxReturn_NonUSPrivatePension, WebUID, Nothing, Nothing)
                End If
                If currentConnection IsNot Nothing Then currentConnection.CloseConn()
                currentConnection.Dispose()
            End Try

            ' Failures reach the caller only through res, because no exception escapes the inner
            ' handlers.
            Return res
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class

End Namespace
