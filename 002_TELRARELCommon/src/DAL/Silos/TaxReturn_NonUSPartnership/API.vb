' Reads and saves a tax return's non-US partnership answer through stored procedures, and keeps
' the fetched tables in an in-memory list of cache items. Get checks row security and looks up the
' user. It drops expired items and reuses the newest item whose TaxReturnID matches. Otherwise it
' runs the read procedure, trims the rows to the configured limit, caches the result, and finally
' returns the result of ApplyLinq for the WebUID. Save runs role and row permission checks and may
' read the current values to build a change log. It then runs the save procedure, expires the
' related caches and writes the change log. Outcomes of the checks and database calls are recorded
' with Finalise on the returned result.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports HourGlass = TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxReturn_NonUSPartnership
Public Class API

    ''' <summary>
    ''' These credentials open the connection for every read and save made by this instance.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' One collection is shared by every call on this instance; BlockingCollection lets concurrent
    ''' callers take and add items safely.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSPartnership"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero matches or duplicates both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                          Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        Dim lCacheItem As New CacheItem(TaxReturnID)
        lCacheItem.ProcName = "usp_GetTaxReturn_NonUSPartnership"
        lCacheItem.RootName = "TaxReturn_NonUSPartnership"
        lCacheItem.RootDisplayName = "TDO"
        Dim UserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' With row security on, a call that has no WebUID returns an empty result finalised
            ' with the last flag True, before any cache or database access.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                lCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return lCacheItem
            End If
            If WebUID.HasValue Then
                Dim userCache = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userCache.Success Then
                    lCacheItem.Finalise(UserName, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return lCacheItem
                End If
                ' The first row's composite user name is passed to every later Finalise call.
                UserName = userCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Remove any outdated items from list
            For n = 1 To CacheItemList.Count
                ' Each pass takes one item and puts it back only if its expiry is still in the
                ' future, so after Count passes every original item has been checked once. For
                ' example, 3 items with one expired leave 2.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Attempt to find latest and also valid cache item from list
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
                ' Items are visited from the latest expiry down, so the newest matching item wins.
                ' A match on TaxReturnID is accepted in both branches, truncated or not.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        lCacheItem = item
                        Exit For
                    End If

                ElseIf GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    lCacheItem = item
                    Exit For
                End If
            Next

            ' The freshly built item has no MasterData, so it still being Nothing means no cached
            ' item matched and the database must be queried.
            If lCacheItem.MasterData Is Nothing Then
                ' Ticks of the current time serve as the cache item's ID.
                lCacheItem.CacheItemID = Date.Now.Ticks
                lCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSPartnership)
                lCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSPartnership)
                lCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSPartnership)

                Dim lConn As New Connection, lCmd As SqlCommand, lAdp As New SqlDataAdapter, lMasterData As New DataTable
                Dim lStartTime As Long = Date.Now.Ticks
                lCacheItem.Parameters = lCacheItem.SQLParameters

                Try
                    HourGlass.ShowDALHourGlass?.Invoke()

                    If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(lConn.ConnectionError)
                    End If

                    lCmd = New SqlCommand With {
                        .Connection = lConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = lCacheItem.QueryTimeout,
                        .CommandText = lCacheItem.ProcName}

                    lCmd.Parameters.AddRange(lCacheItem.SQLParameters.ToArray)

                    lAdp.SelectCommand = lCmd
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill loads rows; EndLoadData turns them back on.
                    lMasterData.BeginLoadData()
                    lAdp.Fill(lMasterData)
                    lMasterData.EndLoadData()

                    'This is where the restriction of rows can be applied
                    'First we find out how many can be returned and then take that number
                    If lMasterData.Rows.Count > lCacheItem.MaxRows Then
                        lCacheItem.IsMaxRows = True
                        lMasterData = lMasterData.AsEnumerable.Take(lCacheItem.MaxRows).CopyToDataTable
                    End If

                    lCacheItem.MasterData = lMasterData
                    ' The item is added to the cache before Finalise, so later calls reuse this
                    ' same object.
                    CacheItemList.Add(lCacheItem)
                    lCacheItem.Finalise(UserName, lStartTime, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    lCacheItem.Finalise(UserName, lStartTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    lCacheItem.Finalise(UserName, lStartTime, Nothing, ex, Nothing, False)
                Finally
                    If lConn IsNot Nothing Then lConn.CloseConn()
                    lConn.Dispose()
                    lAdp.Dispose()
                End Try

                ' A failed fetch returns the unfiltered item with its error and skips the
                ' row-limit handler and ApplyLinq.
                If Not lCacheItem.Success Then Return lCacheItem
            End If

            ' The handler runs for truncated items both when freshly fetched and when taken from
            ' the cache.
            If lCacheItem.IsMaxRows Then HourGlass.HandleDALIsMaxRows?.Invoke(lCacheItem)

            Return lCacheItem.ApplyLinq(WebUID)

        Finally
            ' This runs on every exit, including the early row-security returns made before the
            ' hourglass was shown.
            HourGlass.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' A missing TaxReturnID means an insert; the TaxReturnID parameter is InputOutput, so the
    ''' procedure returns the new or existing ID through it.
    ''' </summary>
    Public Function Save(ByVal TaxReturnID As Integer?,
                      ByVal NonUSPartnershipYNAnswerID As Integer?,
                      ByVal NonUSPartnershipNotes As String,
                      ByVal WebUID As Integer?,
                      Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult


        Dim ParameterList As New List(Of SqlParameter)
        Dim UserName As String = Nothing
        Dim Ins As Boolean = Not TaxReturnID.HasValue
        ' Starts from the global change-log setting, and the user's HASCHANGELOG flag replaces it
        ' when a WebUID is given; it decides whether old values are read and a change log is
        ' written.
        Dim NeedsCacheExpiry As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            ParameterList.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            ParameterList.Add(CreateParameter("NonUSPartnershipYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSPartnershipYNAnswerID))
            ParameterList.Add(CreateParameter("NonUSPartnershipNotes", SqlDbType.VarChar, ParameterDirection.Input, NonUSPartnershipNotes))
            ParameterList.Add(CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            Dim lResult As New ProcResult With {
                .ProcName = "usp_SaveTaxReturn_NonUSPartnership",
                .RootName = "TaxReturn_NonUSPartnership",
                .Parameters = ParameterList,
                .ProcType = Constants.Enums.ProcType.SAVE
                }

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                lResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return lResult
            End If

            If WebUID.HasValue Then

                Dim cResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cResult.Success Then
                    lResult.Finalise(UserName, Nothing, cResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return lResult
                End If

                'ChangeLog is only done if enabled for this user record.
                'We are using the restrictions on the user that makes the change.
                'We cannot deduce who will see a change, so we use the restrictions
                'of the current user rather than try to work out what everyone else can
                'see and communicate a change to them only if they can see it.
                UserName = cResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                NeedsCacheExpiry = cResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                'Check role permission
                cResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not cResult.Success Then
                    lResult.Finalise(UserName, Nothing, cResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return lResult
                End If
                If GeneralHelpers.IsEmpty(cResult.Data) Then
                    lResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return lResult
                End If

                'Check row permission
                cResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not cResult.Success Then
                    lResult.Finalise(UserName, Nothing, cResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return lResult
                End If
                If GeneralHelpers.IsEmpty(cResult.Data) Then
                    lResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return lResult
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim cLog = New ChangeLogHelper(Not Ins, False, False)

            Dim res As CacheItem = Nothing

            ' ParentRecordID and DocumentNumber are never assigned here and reach ChangeLog.Save
            ' as Nothing.
            Dim ParentRecordID As Integer? = Nothing

            Dim DocumentNumber As String = Nothing

            Dim ClientHoldingID As Integer? = Nothing

            Dim SubContractorTypeID As Integer? = Nothing

            Dim SubContractorNotes As String = Nothing


            If NeedsCacheExpiry Then

                If Not Ins Then
                    ' The current values are read with the same WebUID, so they go through the
                    ' same row security as the caller. On an insert nothing is read and the old
                    ' values stay Nothing.
                    res = RENNONOR.DataLayer.TaxReturn_NonUSPartnership.Get(TaxReturnID, WebUID)
                    If Not res.Success Then
                        lResult.Finalise(Nothing, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return lResult
                    End If
                    If GeneralHelpers.IsNotEmpty(res.Data) Then
                        ClientHoldingID = res.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        SubContractorTypeID = res.Data.Rows(0).Field(Of Integer?)(Fields.NONUSPARTNERSHIPYNANSWERID)
                        SubContractorNotes = res.Data.Rows(0).Field(Of String)(Fields.NONUSPARTNERSHIPNOTES)
                    End If
                End If

                cLog.Compare("TaxReturnID", TaxReturnID, ClientHoldingID, Nothing, Nothing, False)

                ' Besides the raw IDs, the display names of the new and old answers are looked up;
                ' SafeRows with ?. gives Nothing when no answer row is found.
                cLog.Compare("Non-US Partnership Owner?", NonUSPartnershipYNAnswerID, SubContractorTypeID,
                             If(NonUSPartnershipYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSPartnershipYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                             If(SubContractorTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SubContractorTypeID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                             False)
                cLog.Compare("Notes", NonUSPartnershipNotes, SubContractorNotes, Nothing, Nothing, False)

            End If


            Dim lConn As New Connection
            Dim lStartTime As Long = Date.Now.Ticks
            Try

                If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(lConn.ConnectionError)
                End If

                Dim lCmd As New SqlCommand With {
                    .Connection = lConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSPartnership),
                    .CommandText = lResult.ProcName}

                lCmd.Parameters.AddRange(ParameterList.ToArray)

                lCmd.ExecuteNonQuery()

                ' A null output ID counts as a failure even if the procedure ran; the exception is
                ' caught below and finalised as an error.
                If lCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                End If

                lResult.ReturnValue = lCmd.Parameters("@TaxReturnID").Value

                ' Outside the web context, the save is also recorded in the web cache expiry table
                ' under this procedure's key.
                If Not RENNONOR.IsWeb Then

                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSPartnership)

                End If

                lResult.Finalise(UserName, lStartTime, Nothing, Nothing, Nothing, False)

            Catch ex As Microsoft.Data.SqlClient.SqlException
                lResult.Finalise(UserName, lStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                lResult.Finalise(UserName, lStartTime, Nothing, ex, Nothing, False)
            Finally
                ' Related caches expire on every save, whether or not it failed. The change log is
                ' written only after a successful save with detected changes: the row is re-read
                ' by the returned ID to get its full name, and the type passed is 1 for an insert
                ' and 2 for an update.
                CacheExpiry.ExpireSaveRelatedCache()
                If NeedsCacheExpiry AndAlso lResult.Success AndAlso cLog.HasChanges Then
                    Dim res2 = RENNONOR.DataLayer.TaxReturn_NonUSPartnership.Get(lResult.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                  If(Ins, 1, 2),
                                                  cLog.ChangeText,
                                                  lResult.ReturnValue,
                                                  GeneralHelpers.SafeRows(res2.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                  ParentRecordID,
                                                  DocumentNumber,
                                                  Constants.Enums.DBChangeLogKey.TaxReturn_NonUSPartnership,
                                                  WebUID,
                                                  Nothing,
                                                  Nothing)
                End If
                If lConn IsNot Nothing Then lConn.CloseConn()
                lConn.Dispose()
            End Try

            Return lResult

        Finally
            ' The hourglass is hidden on every exit, including the permission-check returns made
            ' before it was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class
End Namespace
