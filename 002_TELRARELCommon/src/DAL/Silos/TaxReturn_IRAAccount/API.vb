Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Collections.Generic
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

#Region "*** COPY THIS WHOLE REGION TO THE <parent>SILO***"
Namespace DAL.Silos.TaxReturn_IRAAccount

    ''' <summary>
    ''' Cached reads and saves for TaxReturn_IRAAccount. Database credentials are fixed when the
    ''' object is built.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ' ******************************************************************************************************************************************************
        ' Used by SILO proc cache, Silo DAL and Validator - ordinarily cannot be Private
        ' ******************************************************************************************************************************************************
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_IRAAccount"

        ' ******************************************************************************************************************************************************
        ' Allows calling class to check whether a cache item has been registered (ExpiryDateTime not checked - IE to prevent endless loops) 
        ' ******************************************************************************************************************************************************

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this id. Two entries with the same id read
                ' as absent.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ' ******************************************************************************************************************************************************
        ' Proc Cache Wrapper (retrieval), inc. deletion of stale cache items and duplicate proc calls.
        ' Most code generated from usp_G_TaxReturn_IRAAccount.prc (which must be 'compiled'/run first)
        ' ******************************************************************************************************************************************************

        Public Function [Get](
                             Optional TaxReturnID As Integer? = Nothing,
                             Optional WebUID As Integer? = Nothing
                             ) As CacheItem

            ' The new item has no MasterData. That absence is what triggers the database fetch
            ' further down.
            Dim result As New CacheItem(TaxReturnID)

            ' *** Keep 1
            With result
                .ProcName = "usp_GetTaxReturn_IRAAccount"
                .RootName = "TaxReturn_IRAAccount"
                .RootDisplayName = "TDO"
            End With

            Dim CompositeUserName As String = Nothing

            ' ************************************************************************************************************************************************
            ' START: Straightforward coding - no intervention required
            ' ************************************************************************************************************************************************
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' START: Row Security ***************************************************************************************************************************
                ' No point proceeding if no WebUID yet RowSecurity is enabled (to protect data access)
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Returns before any cache lookup or database access.
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If
                ' END: Row Security *****************************************************************************************************************************

                ' START: Data Security **************************************************************************************************************************
                ' It is impossible for bogus ClientID/WebUID/DatabaseID combos to get into the database if coding is protected up front with Row Security
                ' Any bogus combos accidentally getting through will be filtered out by row security within the Linq code sections of the stored proc
                ' We therefore do not include Data Security within Stored Procs and it is never included within proc cache siloes
                ' END: Security *********************************************************************************************************************************

                ' START: Handle Proc Cache **********************************************************************************************************************
                ' The 'expiry' code has to be done within this function otherwise tends to be overwritten/replaced by generated edits
                ' Stored Proc cache handling:  Get relevant stuff from the proc cache (note that the 'webcacheexpiry' table knows nowt about this tho)
                ' Step 1. Delete expired Cache entries
                ' Step 2. Attempt to return cached data
                ' Step 3. If nothing/no record in Cache, check with the 'webcacheexpiry' table to see whether expiry processes changed the underlying data (whether by this server or another)
                '         This mechanism can be fooled by this server if direct calls to the DB engine are made
                ' IMPORTANT: Expiry processing needs to remain within the relevant partial class to avoid being overwritten/lost when proc code is re-generated
                ' Cache is segregated here by CompositeUsername to allow Row Security to be implemented independently
                If WebUID.HasValue Then
                    ' A failed user lookup ends the call with that error. On success, Rows(0)
                    ' assumes at least one row came back.
                    Dim t As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not t.Success Then
                        result.Finalise(CompositeUsername, Nothing, t.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    CompositeUsername = t.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If


                ' 1.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Find a replacement
                For Each cachedItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' Both branches reuse a cached item on an exact TaxReturnID match, whether or
                    ' not it was truncated. The descending order makes the entry with the latest
                    ' expiry win.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            ' Cached item is maxrows - but is parameter LESS restrictive than what exists in Cache
                            ' [ Ignore cached data ]
                            result = cachedItem
                            Exit For
                        End If
                    ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        ' Cached item is not maxrows - so param is NOT less restrictive given what exists in Cache
                        ' [ Use cached data ]
                        result = cachedItem
                        Exit For
                    End If
                Next


                ' 4. Attempt to populate data from the underlying Stored Proc
                If result.MasterData Is Nothing Then
                    ' Ticks give each fetched entry a fresh CacheItemID. The same 16875 is passed
                    ' to all three settings lookups, so keep them in step.
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_IRAAccount)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_IRAAccount)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_IRAAccount)

                    Dim cn As New Connection
                    Dim cm As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time in ticks, passed to Finalise on every outcome.
                    Dim ms As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try
                        ' *** COPY THIS STRAIGHTFORWARD CODE AS-IS ***
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If
                        cm = New SqlCommand
                        With cm
                            .Connection = cn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = result.QueryTimeout
                            .CommandText = result.ProcName
                        End With
                        ' SQLParameters builds new SqlParameter objects on each call. A
                        ' SqlParameter can belong to only one SqlParameterCollection, so the list
                        ' stored in Parameters cannot be reused here.
                        cm.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = cm
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows. EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' START: Handle IsMaxRows (rowcount reached) ***************************************************************************************************
                        ' LINQ is used to trim the final results if in excess of 'MaxRows'
                        Dim RowCount As Integer = dt.Rows.Count
                        ' Example: 1200 rows with MaxRows 1000 keeps the first 1000 in proc order
                        ' and sets IsMaxRows. If MaxRows is Nothing the comparison is not True, so
                        ' nothing is trimmed.
                        If RowCount > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = (From row In dt
                                  Take result.MaxRows.Value).CopyToDataTable()
                        End If
                        ' END: Handle IsMaxRows *************************************************************************************************************

                        result.MasterData = dt
                        ' Only a successful fetch is cached, and it is cached before any per-user
                        ' filtering. One entry therefore serves every user who asks for the same
                        ' TaxReturnID.
                        CacheItemList.Add(result)
                        result.Finalise(CompositeUsername, ms, Nothing, Nothing, Nothing, False)
                    Catch sex As SqlException
                        result.Finalise(CompositeUsername, ms, Nothing, Nothing, sex, False)
                    Catch ex As Exception
                        result.Finalise(CompositeUsername, ms, Nothing, ex, Nothing, False)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' On failure the unfiltered result is returned as-is, and nothing was added to
                    ' the cache.
                    If Not result.Success Then
                        Return result
                    End If
                End If
                ' ***********************************************************************************************************************************************
                ' END: Handle Proc Cache
                ' ***********************************************************************************************************************************************

                ' Apply Linq (to FINAL result ONLY)
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                ' Cache hits and fresh fetches both end here. Callers get ApplyLinq's filtered
                ' copy, never the cached table. HandleDALIsMaxRows sees the unfiltered item.
                Return result.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit, including the early returns where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' *** COPY THIS STRAIGHTFORWARD CODE AS-IS - END ***
        End Function


        ' ******************************************************************************************************************************************************
        ' Save wrapper (Insert or Update)
        ' ******************************************************************************************************************************************************

        Public Function Save(
      TaxReturnID As Integer?,
      IRAAccountYNAnswerID As Integer?,
      IRADataYNAnswerID As Integer?,
                          WebUID As Integer?,
      Optional ClientID As Integer? = Nothing) As ProcResult

            ' ************************************************************************************************************************************************
            ' START: Straightforward coding - no intervention required
            ' ************************************************************************************************************************************************
            Dim pp As New List(Of SqlParameter)

            ' *** Keep 1
            Dim CompositeUsername As String = Nothing
            Dim IsUpdate As Boolean = TaxReturnID.HasValue ' ... var required as the TaxReturnID parameter gets replaced with the new ID!
            ' This is the application-wide default. When a WebUID is given, the user's own setting
            ' replaces it.
            Dim HasChangelog As Boolean = RENNONOR.HasChangeLog

            ' ************************************************************************************************************************************************
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Create the parameters
                ' *** Use CreateParameter() if there is some coding involved - use CreateParam() if straightforward mapping to a procedure parameter
                pp.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                pp.Add(ParameterHelper.CreateParameter("IRAAccountYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRAAccountYNAnswerID))
                pp.Add(ParameterHelper.CreateParameter("IRADataYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRADataYNAnswerID))
                ' ClientID is not sent to the proc. It is used only for the row security check.
                pp.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_IRAAccount",
                    .RootName = "TaxReturn_IRAAccount",
                    .Parameters = pp,
                    .ProcType = Constants.Enums.ProcType.Save
                }

                ' START: Row Security ***************************************************************************************************************************
                ' No point proceeding if no WebUID yet RowSecurity is enabled (to protect data access)
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Returns before any permission lookup, hourglass or database work.
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If
                ' END: Row Security *****************************************************************************************************************************

                ' START: Data Security **************************************************************************************************************************
                ' Data security (WebUID/WebUserTypeID/UserRoleID etc) are validated within the stored proc
                If WebUID.HasValue Then
                    ' All role and row checks run only when a WebUID is given. With row security
                    ' off and no WebUID, the save goes ahead without them.
                    Dim cr As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cr.Success Then
                        result.Finalise(CompositeUsername, Nothing, cr.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    CompositeUsername = cr.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangelog = cr.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Any row returned grants the edit. An empty result denies the save.
                    cr = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cr.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not cr.Success Then
                        result.Finalise(CompositeUsername, Nothing, cr.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(cr.Data) Then
                        result.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                    ' Row security for the supplied ClientID. An empty result denies the save.
                    cr = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not cr.Success Then
                        result.Finalise(CompositeUsername, Nothing, cr.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    If GeneralHelpers.IsEmpty(cr.Data) Then
                        result.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If
                ' END: Data Security ****************************************************************************************************************************

                ' START: Handle Changelog ***********************************************************************************************************************
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Built even when change logging is off, but Compare only runs when HasChangelog
                ' is set.
                Dim cl As New ChangeLogHelper(IsUpdate, False, False)
                Dim OldEntities As CacheItem = Nothing
                Dim OldClientID As Integer? = Nothing
                Dim OldDatabaseID As String = Nothing
                Dim OldTaxReturnID As Integer? = Nothing
                Dim OldIRAAccountYNAnswerID As Integer? = Nothing
                Dim OldIRADataYNAnswerID As Integer? = Nothing
                If HasChangelog Then
                    If IsUpdate Then
                        ' Old values are read through the cached Get with the same WebUID, so they
                        ' are filtered by the user's client access. If no row comes back, the old
                        ' values stay Nothing.
                        OldEntities = RENNONOR.DataLayer.TaxReturn_IRAAccount.Get(TaxReturnID, WebUID)
                        If Not OldEntities.Success Then
                            result.Finalise(Nothing, Nothing, OldEntities.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If

                        If GeneralHelpers.IsNotEmpty(OldEntities.Data) Then
                            OldTaxReturnID = OldEntities.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            OldIRAAccountYNAnswerID = OldEntities.Data.Rows(0).Field(Of Integer?)(Fields.IRAACCOUNTYNANSWERID)
                            OldIRADataYNAnswerID = OldEntities.Data.Rows(0).Field(Of Integer?)(Fields.IRADATAYNANSWERID)
                        End If
                    End If

                    cl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, OldTaxReturnID, Nothing, Nothing, False)
                    ' Display names are looked up only for IDs that have a value.
                    cl.Compare(Of Integer?)("IRA Contributions?", IRAAccountYNAnswerID, OldIRAAccountYNAnswerID, If(IRAAccountYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, IRAAccountYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldIRAAccountYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldIRAAccountYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    cl.Compare(Of Integer?)("IRADataYNAnswerID", IRADataYNAnswerID, OldIRADataYNAnswerID, If(IRADataYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, IRADataYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldIRADataYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OldIRADataYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If
                ' ***********************************************************************************************************************************************
                ' END: Handle Changelog
                ' ***********************************************************************************************************************************************

                ' Run the stored proc
                Dim cn As New Connection
                Dim cm As SqlCommand
                Dim ms As Long = Date.Now.Ticks
                Try

                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cm = New SqlCommand
                    With cm
                        .Connection = cn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' 16879 here matches the id passed to DBWebCacheExpiry.Save below.
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRAAccount)
                        .CommandText = result.ProcName
                    End With
                    cm.Parameters.AddRange(pp.ToArray)
                    cm.ExecuteNonQuery()

                    ' The proc must return the ID through the output parameter. DBNull is turned
                    ' into an exception so the Catch records the save as failed.
                    If cm.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    result.ReturnValue = DirectCast(cm.Parameters("@TaxReturnID").Value, Integer?)

                    ' Inform any other servers within a Web farm that Cache Expiry action is required
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRAAccount)
                    ' Reached only after the proc ran and returned an ID.
                    result.Finalise(CompositeUsername, ms, Nothing, Nothing, Nothing, False)
                Catch sex As SqlException
                    result.Finalise(CompositeUsername, ms, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    result.Finalise(CompositeUsername, ms, Nothing, ex, Nothing, False)
                Finally
                    ' ***********************************************************************************************************************************************
                    ' START: Handle Proc Cache ExpireSave
                    ' ***********************************************************************************************************************************************
                    ' Always clear the Cache for the relevant Silo
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' ***********************************************************************************************************************************************
                    ' END: Handle Proc Cache ExpireSave
                    ' ***********************************************************************************************************************************************

                    ' START: Partial code to handle changelog ***************************************************************************************************
                    If HasChangelog AndAlso result.Success AndAlso cl.HasChanges Then
                        ' Obtain the new ID for the ChangeLog entry
                        Dim newEntities As CacheItem = RENNONOR.DataLayer.TaxReturn_IRAAccount.Get(result.ReturnValue, WebUID)
                        ' Change type is 2 for an update and 1 for an insert. The ChangeLog.Save
                        ' result is not checked.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), cl.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(newEntities.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), OldClientID, OldDatabaseID, Constants.Enums.DBChangeLogKey.TaxReturn_IRAAccount, WebUID, Nothing, Nothing)
                    End If
                    ' ***********************************************************************************************************************************************
                    ' END: Partial code to handle changelog
                    ' ***********************************************************************************************************************************************
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try
                ' Returned on success and failure alike. Callers must check Success.
                Return result
            Finally
                ' Hides the hourglass on every exit from the save, including the early returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
#End Region
