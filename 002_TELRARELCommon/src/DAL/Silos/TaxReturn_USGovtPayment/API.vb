' Reads and saves the US government payment answer of a tax return through two stored procedures,
' keeping read results in an in-memory cache shared by all calls on this instance. [Get] resolves
' the caller's username when a WebUID is given, drops expired cache entries, reuses the newest
' cached entry for the same TaxReturnID or else runs the read procedure, then filters the result
' for the user with ApplyLinq. Save checks the user's role and row permissions, records old values
' when change logging is on, runs the save procedure, expires related cache and then writes a
' change-log entry built from a fresh [Get]. Database failures come back through Finalise on the
' returned object.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_USGovtPayment
Public Class API

    ''' <summary>
    ''' Set once by the constructor and used by both methods to open every connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Entries are added only by [Get] after a successful load and removed only by its expiry
    ''' sweep.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_USGovtPayment"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this id, so zero or duplicate entries both give
            ' False.
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        Dim cacheResult = New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxReturn_USGovtPayment",
            .RootName = "TaxReturn_USGovtPayment",
            .RootDisplayName = "TDO"
        }
        Dim websecUsername As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' With row security on, a call without a WebUID is finalised with the last flag set to
            ' True and returns before any cache lookup or query.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                cacheResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheResult
            End If

            If WebUID IsNot Nothing Then
                Dim temp = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not temp.Success Then
                    cacheResult.Finalise(websecUsername, Nothing, temp.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheResult
                End If
                ' Reads the first row of the user lookup; this username is passed to every later
                ' Finalise call.
                websecUsername = temp.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' The count is fixed when the loop starts, so each entry present then is taken once
            ' and put back only if it has not expired; with three entries of which one has
            ' expired, two remain.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so the most recently loaded entry for the same TaxReturnID
            ' wins, and a Nothing TaxReturnID is matched as well; a hit replaces cacheResult with
            ' the shared cached instance, whose MasterData is already set.
            For Each item In From itm In CacheItemList Order By itm.ExpiryDateTime Descending
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheResult = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheResult = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached entry matched, so only a cache miss
            ' reaches the database.
            If cacheResult.MasterData Is Nothing Then
                ' The tick stamp serves as the id that CacheExists looks up.
                cacheResult.CacheItemID = Date.Now.Ticks
                cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USGovtPayment)
                cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USGovtPayment)
                cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USGovtPayment)

                Dim conn As New Connection()
                Dim Command As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                cacheResult.Parameters = cacheResult.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is rethrown as a general Exception so the matching catch below
                    ' finalises it.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    Command = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheResult.QueryTimeout, .CommandText = cacheResult.ProcName}
                    Command.Parameters.AddRange(cacheResult.SQLParameters.ToArray())
                    da.SelectCommand = Command

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows of 500 and 520 rows returned, IsMaxRows becomes True and only
                    ' the first 500 rows are kept.
                    If dt.Rows.Count > cacheResult.MaxRows Then
                        cacheResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable
                    End If

                    cacheResult.MasterData = dt
                    ' Only reached after a successful fill, so failed loads never enter the cache.
                    CacheItemList.Add(cacheResult)
                    cacheResult.Finalise(websecUsername, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    cacheResult.Finalise(websecUsername, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheResult.Finalise(websecUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns here, skipping the max-rows handler and ApplyLinq.
                If Not cacheResult.Success Then Return cacheResult
            End If

            If cacheResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)

            ' The cache is matched on TaxReturnID alone, so the per-user filter is applied on
            ' every return, cache hits included.
            Return cacheResult.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' A Nothing TaxReturnID inserts a new row, whose id comes back through the InputOutput
    ''' parameter; ClientID is used only by the row-security check.
    ''' </summary>
    Public Function Save(ByVal TaxReturnID As Integer?, ByVal USGovtPaymentYNAnswerID As Integer?, ByVal WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim parameterList As New List(Of SqlParameter)
        Dim websecUsername As String = Nothing
        Dim isUpdate As Boolean = TaxReturnID IsNot Nothing
        ' Starts from the global setting and is replaced by the user's own flag when a WebUID is
        ' given.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("USGovtPaymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USGovtPaymentYNAnswerID))
            parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim prcResult = New ProcResult() With {.ProcName = "usp_SaveTaxReturn_USGovtPayment", .RootName = "TaxReturn_USGovtPayment", .Parameters = parameterList, .ProcType = DAL.Constants.Enums.ProcType.SAVE}
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                prcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return prcResult
            End If
            If WebUID IsNot Nothing Then
                Dim temp = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not temp.Success Then
                    prcResult.Finalise(websecUsername, Nothing, temp.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return prcResult
                End If
                websecUsername = temp.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = temp.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Role check with the fixed number 561 and the user's role id; an empty result
                ' means no edit permission.
                temp = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, temp.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not temp.Success Then
                    prcResult.Finalise(websecUsername, Nothing, temp.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return prcResult
                End If
                If GeneralHelpers.IsEmpty(temp.Data) Then
                    prcResult.Finalise(websecUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return prcResult
                End If

                ' Row-level check on ClientID for this user; again an empty result refuses the
                ' save.
                temp = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not temp.Success Then
                    prcResult.Finalise(websecUsername, Nothing, temp.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return prcResult
                End If
                If GeneralHelpers.IsEmpty(temp.Data) Then
                    prcResult.Finalise(websecUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return prcResult
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cLog As New DAL.Helpers.ChangeLogHelper(isUpdate, False, False)
            Dim cacheResult As CacheItem = Nothing
            Dim parentID As Integer? = Nothing
            Dim parentName As String = Nothing
            Dim TaxReturnID_OLD As Integer? = Nothing
            Dim USGovtPaymentYNAnswerID_OLD As Integer? = Nothing
            ' Old values are read through [Get] before saving, so they may come from the cache
            ' rather than from a new query.
            If hasChangeLog Then
                If isUpdate Then
                    ' The same [Get] applies the row-security and WebUID rules, so a failure there
                    ' stops the save.
                    cacheResult = RENNONOR.DataLayer.TaxReturn_USGovtPayment.Get(TaxReturnID, WebUID)
                    If Not cacheResult.Success Then
                        prcResult.Finalise(Nothing, Nothing, cacheResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return prcResult
                    End If
                    If GeneralHelpers.IsNotEmpty(cacheResult.Data) Then
                        TaxReturnID_OLD = cacheResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USGovtPayment.Fields.TAXRETURNID)
                        USGovtPaymentYNAnswerID_OLD = cacheResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USGovtPayment.Fields.USGOVTPAYMENTYNANSWERID)
                    End If
                End If
                cLog.Compare("TaxReturnID", TaxReturnID, TaxReturnID_OLD, Nothing, Nothing, False)
                ' Besides the raw ids, passes the YNAnswer names for the new and old values, each
                ' looked up only when its id is not Nothing.
                cLog.Compare("Received US Government Payments?", USGovtPaymentYNAnswerID, USGovtPaymentYNAnswerID_OLD, If(USGovtPaymentYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USGovtPaymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), If(USGovtPaymentYNAnswerID_OLD Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USGovtPaymentYNAnswerID_OLD, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)
            End If

            Dim conn As New Connection()
            Dim command As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                command = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USGovtPayment), .CommandText = prcResult.ProcName}
                command.Parameters.AddRange(parameterList.ToArray())
                command.ExecuteNonQuery()
                ' The procedure must set the output id; if it does not, the thrown exception is
                ' finalised by the general catch.
                If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                prcResult.ReturnValue = command.Parameters("@TaxReturnID").Value
                ' Outside the web context, the save is also recorded against this procedure for
                ' cache expiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USGovtPayment)
                prcResult.Finalise(websecUsername, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                prcResult.Finalise(websecUsername, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                prcResult.Finalise(websecUsername, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Related cache is expired whether or not the save succeeded.
                CacheExpiry.ExpireSaveRelatedCache()
                ' A change-log entry is written only after a successful save that changed
                ' something; the saved row is read again to get its full name.
                If hasChangeLog AndAlso prcResult.Success AndAlso cLog.HasChanges Then
                    Dim savedResult As CacheItem = RENNONOR.DataLayer.TaxReturn_USGovtPayment.Get(prcResult.ReturnValue, WebUID)
                    ' Passes 2 for an update and 1 for an insert, with the returned TaxReturnID as
                    ' the record id.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), cLog.ChangeText, prcResult.ReturnValue, GeneralHelpers.SafeRows(savedResult.Data, 0)?.Field(Of String)(DAL.Silos.TaxReturn_USGovtPayment.Fields.TAXRETURNFULLNAME), parentID, parentName, Constants.Enums.DBChangeLogKey.TaxReturn_USGovtPayment, WebUID, Nothing, Nothing)
                End If
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return prcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
