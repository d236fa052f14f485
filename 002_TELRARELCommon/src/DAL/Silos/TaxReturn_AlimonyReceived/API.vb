Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_AlimonyReceived

''' <summary>
''' Cached, row-filtered reads and role- and row-secured saves of whether alimony was received on a
''' tax return.
''' </summary>
Public Class API

#Region "Internal Properties"

    ''' <summary>
    ''' Shared by every Get on this instance. BlockingCollection allows concurrent Add and TryTake.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.CacheItem)
    Friend Property CacheName As String = "TaxReturn_AlimonyReceived"

#End Region

#Region "Members"

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

#End Region

#Region "Constructor"

    Public Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Cache Exists"

    Public ReadOnly Property CacheExists(ByVal [id] As Long) As Boolean
        Get
            ' An ID held by two items reports False. IDs are DateTime.Now.Ticks, so two items
            ' created in the same tick collide.
            Return CacheItemList.Where(Function(item) item.CacheItemID = [id]).Count = 1
        End Get
    End Property

#End Region

#Region "Read"

    ''' <summary>
    ''' Reuses the newest-expiring cache entry with the same TaxReturnID, otherwise queries the
    ''' database, then filters the result for WebUID.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.CacheItem

        Const BaseProcName As String = "usp_GetTaxReturn_AlimonyReceived"
        Const RootName As String = "TaxReturn_AlimonyReceived"
        Const RootDisplayName As String = "TDO"

        'construct return cache item
        [Get] = New Silos.TaxReturn_AlimonyReceived.CacheItem(TaxReturnID)
        [Get].ProcName = BaseProcName
        [Get].RootName = RootName
        [Get].RootDisplayName = RootDisplayName

        Dim DBWebUsername As String = Nothing

        Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            'row security handled by procedure
            If Helpers.RENNONOR.IsRowSecurity Then
                ' With row security on, a call without a WebUID returns before any database query.
                If Not WebUID.HasValue Then
                    [Get].Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return [Get]
                End If
            End If

            'get WebUsername
            If WebUID.HasValue Then
                Dim web_cacheItem As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not web_cacheItem.Success Then
                    [Get].Finalise(DBWebUsername, Nothing, web_cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return [Get]
                End If
                ' Assumes a successful user lookup has at least one row. An empty table throws
                ' here, outside the inner Catch blocks.
                DBWebUsername = web_cacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'remove any expired cache items
            For n = 1 To CacheItemList.Count
                Dim taken As Silos.TaxReturn_AlimonyReceived.CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'get the last expiring cache matching the query criteria (cache items are sorted by expiry datetime)
            For Each cachedItem As Silos.TaxReturn_AlimonyReceived.CacheItem In CacheItemList.OrderByDescending(Of DateTime)(Function(item) item.ExpiryDateTime)
                ' Both branches need an exact TaxReturnID match. A truncated item is reused too,
                ' but it also goes through HandleDALIsMaxRows below.
                If cachedItem.IsMaxRows Then
                    'we are only interested in this cache if the stored TaxReturnID is the same as the required value
                    If Not Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then Continue For
                    'IsMaxRows items will be checked against the DB to see whether the no.rows has changed
                    [Get] = cachedItem
                    Exit For
                Else
                    'not maxrows therefore just check whether the requested records are available in this cache 
                    If Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        [Get] = cachedItem
                        Exit For
                    End If
                End If
            Next

            'load the data and create new cache if we didn't find a suitable one
            If [Get].MasterData Is Nothing Then

                'create new Cacheitem
                [Get].CacheItemID = DateTime.Now.Ticks
                ' All three settings use the same key, so timeout, expiry and row limit are
                ' configured together.
                [Get].QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_AlimonyReceived)
                [Get].CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_AlimonyReceived)
                [Get].MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_AlimonyReceived)

                Dim DBConn As New DAL.Framework.Connection
                Dim dbComm As SqlCommand
                Dim dp As New SqlDataAdapter
                Dim dt As New DataTable
                Dim ts As Long = DateTime.Now.Ticks

                'add parameters property
                [Get].Parameters = [Get].SQLParameters
                Try
                    'optional event to show hour glass
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception so it is finalised by the same Catch
                    ' blocks as query errors.
                    If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)
                    dbComm = New SqlCommand With {.Connection = DBConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = [Get].QueryTimeout, .CommandText = [Get].ProcName}
                    ' SQLParameters builds a fresh list, so these parameters are not the ones held
                    ' in Parameters above.
                    dbComm.Parameters.AddRange([Get].SQLParameters.ToArray)
                    'add the datacommand to the dataadapter (user equivalent of SQL READ)
                    dp.SelectCommand = dbComm
                    'tell the datatable its data is loading
                    dt.BeginLoadData()
                    'fill the datatable with data from the data adapter
                    dp.Fill(dt)
                    'notify the datatable we are complete
                    dt.EndLoadData()

                    'limit the number of rows put into cache to the maximum number of rows
                    Dim numrows As Integer = dt.Rows.Count
                    ' Example: MaxRows 500 and 620 rows returned gives a cached table of 500 rows
                    ' with IsMaxRows True.
                    If numrows > [Get].MaxRows Then
                        [Get].IsMaxRows = True
                        ' A MaxRows of 0 yields an empty sequence, which CopyToDataTable rejects.
                        ' The exception is caught below and the item is finalised as failed,
                        ' without being cached.
                        dt = dt.AsEnumerable().Take([Get].MaxRows).CopyToDataTable
                    End If

                    'load the datatable to the data property
                    [Get].MasterData = dt

                    'add item to the collection
                    CacheItemList.Add([Get])

                    'finalise
                    [Get].Finalise(DBWebUsername, ts, Nothing, Nothing, Nothing, False)
                Catch se As SqlException
                    ' SQL errors go in their own Finalise argument, apart from other exceptions.
                    [Get].Finalise(DBWebUsername, ts, Nothing, Nothing, se, False)
                Catch ex As Exception
                    [Get].Finalise(DBWebUsername, ts, Nothing, ex, Nothing, False)
                Finally
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                    dp.Dispose()
                End Try

                'return datatable, error status and error message
                If Not [Get].Success Then Return [Get]
            End If

            'event handler to use for IsMaxRows items 
            If [Get].IsMaxRows Then
                'call the code to handle the message and get the new cache item with the new data in it
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke([Get])
            End If

            'apply linq
            [Get] = [Get].ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including the early returns made before the hourglass was shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' A TaxReturnID of Nothing means insert. The procedure returns the ID through the InputOutput
    ''' parameter. ClientID is used only for the row security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?,
                         AlimonyReceivedYNAnswerID As Integer?,
                         WebUID As Integer?,
                         Optional ClientID As Integer? = Nothing) As DAL.Framework.ProcResult


        Const BaseProcName As String = "usp_SaveTaxReturn_AlimonyReceived"
        Const RootName As String = "TaxReturn_AlimonyReceived"

        Dim paramList As New List(Of SqlParameter)
        Dim DBWebUsername As String = Nothing
        ' Decides whether old values are read for the audit and which change type the audit
        ' records.
        Dim isUpdate As Boolean = TaxReturnID.HasValue
        ' Global default. When a WebUID is given, the user's own setting replaces it.
        Dim hasChangeLog As Boolean = Helpers.RENNONOR.HasChangeLog

        'Set last activity to ensure it does not time out
        Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Parameters
            paramList.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            paramList.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("AlimonyReceivedYNAnswerID", SqlDbType.Int, ParameterDirection.Input, AlimonyReceivedYNAnswerID))
            paramList.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Built before the security checks so every early return still carries the procedure
            ' name and parameters.
            Save = New DAL.Framework.ProcResult With {.ProcName = BaseProcName, .RootName = RootName, .Parameters = paramList, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

            'Handle row security
            If Helpers.RENNONOR.IsRowSecurity Then
                If Not WebUID.HasValue Then
                    Save.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return Save
                End If
            End If

            If WebUID.HasValue Then

                'Get WebUsername
                Dim web_cacheItem As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not web_cacheItem.Success Then
                    Save.Finalise(DBWebUsername, Nothing, web_cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return Save
                End If
                ' Assumes a successful user lookup has at least one row.
                DBWebUsername = web_cacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                'get the user's hasChangeLog property
                hasChangeLog = web_cacheItem.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                'is the user full access to this file?
                web_cacheItem = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, web_cacheItem.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not web_cacheItem.Success Then
                    Save.Finalise(DBWebUsername, Nothing, web_cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return Save
                End If
                ' An empty result means the user's role has no full access, so nothing is saved.
                If Helpers.GeneralHelpers.IsEmpty(web_cacheItem.Data) Then
                    'user does not have role security to edit this data
                    Save.Finalise(DBWebUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return Save
                End If

                'The user is permitted to access ClientID. This is important for new files. 
                web_cacheItem = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not web_cacheItem.Success Then
                    Save.Finalise(DBWebUsername, Nothing, web_cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return Save
                End If
                ' An empty result means the user may not edit this client, so nothing is saved.
                If Helpers.GeneralHelpers.IsEmpty(web_cacheItem.Data) Then
                    'user does not have row security to edit this data
                    Save.Finalise(DBWebUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return Save
                End If

            End If

            'optional event to show hour glass
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            '1.0 Changelog - create before any changes are made to the data 
            Dim changeAudit As New Helpers.ChangeLogHelper(isUpdate, False, False)

            'TAXRETURN_ALIMONYRECEIVED
            Dim db_TaxReturn_AlimonyReceived_CacheItem As DAL.Framework.CacheItem = Nothing
            Dim db_TaxReturn_AlimonyReceived_TaxYear As Integer? = Nothing
            Dim db_TaxReturn_AlimonyReceived_TaxReturnFullName As String = Nothing
            Dim db_TaxReturn_AlimonyReceived_TaxReturnID As Integer? = Nothing
            Dim db_TaxReturn_AlimonyReceived_AlimonyReceivedYNAnswerID As Integer? = Nothing
            ' Old values must be read before the procedure runs so the audit compares against the
            ' state before the save.
            If hasChangeLog Then

                If isUpdate Then
                    ' Goes through Get, so the old values may come from the cache and are filtered
                    ' for the same WebUID.
                    db_TaxReturn_AlimonyReceived_CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.Get(TaxReturnID, WebUID)
                    If Not db_TaxReturn_AlimonyReceived_CacheItem.Success Then
                        Save.Finalise(Nothing, Nothing, db_TaxReturn_AlimonyReceived_CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return Save
                    End If
                    If Helpers.GeneralHelpers.IsNotEmpty(db_TaxReturn_AlimonyReceived_CacheItem.Data) Then
                        'Parent fields
                        db_TaxReturn_AlimonyReceived_TaxReturnID = db_TaxReturn_AlimonyReceived_CacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        db_TaxReturn_AlimonyReceived_AlimonyReceivedYNAnswerID = db_TaxReturn_AlimonyReceived_CacheItem.Data.Rows(0).Field(Of Integer?)(Fields.ALIMONYRECEIVEDYNANSWERID)
                    End If
                End If

                'Parent fields
                changeAudit.Compare(Of Integer?)("TaxReturnID", TaxReturnID, db_TaxReturn_AlimonyReceived_TaxReturnID, Nothing, Nothing, False)

                'Own fields
                changeAudit.Compare(Of Integer?)("Alimony payments received?", AlimonyReceivedYNAnswerID, db_TaxReturn_AlimonyReceived_AlimonyReceivedYNAnswerID, If(AlimonyReceivedYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, AlimonyReceivedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(db_TaxReturn_AlimonyReceived_AlimonyReceivedYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, db_TaxReturn_AlimonyReceived_AlimonyReceivedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            End If

            Dim DBConn As New TELRAREL.Common.DAL.Framework.Connection
            Dim ts As Long = DateTime.Now.Ticks
            Try
                If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)
                ' This key differs from the one Get uses and is the one passed to DBWebCacheExpiry
                ' below.
                Dim comm As New SqlCommand With {.Connection = DBConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_AlimonyReceived), .CommandText = Save.ProcName}
                comm.Parameters.AddRange(paramList.ToArray())
                comm.ExecuteNonQuery()

                'The result of the operation (if successful) will be in @ParameterName 
                If comm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    ' The lookup uses the @-prefixed name, so it depends on CreateParameter naming
                    ' the parameter that way. A DBNull result is treated as a failed save.
                    Throw New Exception("No value was returned for TaxReturnID")
                Else
                    ' The new ID on insert, or the supplied ID on update. The audit below is keyed
                    ' on it.
                    Save.ReturnValue = comm.Parameters("@TaxReturnID").Value
                End If

                'reset the web's view of the database data expiry datetime
                If Not Helpers.RENNONOR.IsWeb Then
                    ' Only non-web callers reset the web's view of the data expiry.
                    Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_AlimonyReceived)
                End If

                'successful save
                Save.Finalise(DBWebUsername, ts, Nothing, Nothing, Nothing, False)
            Catch se As SqlException
                Save.Finalise(DBWebUsername, ts, Nothing, Nothing, se, False)
            Catch ex As Exception
                Save.Finalise(DBWebUsername, ts, Nothing, ex, Nothing, False)
            Finally

                'expire cache
                CacheExpiry.ExpireSaveRelatedCache()

                '2.0 Changelog - save change audit
                If hasChangeLog AndAlso Save.Success AndAlso changeAudit.HasChanges Then
                    'Get the new parent TaxReturn_AlimonyReceived data
                    Dim new_TaxReturn_AlimonyReceived_CacheItem As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.Get(Save.ReturnValue, WebUID)

                    ' Written only after a successful save with detected changes. Change type is 1
                    ' when no TaxReturnID was supplied and 2 otherwise.
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(Not isUpdate, 1, 2), changeAudit.ChangeText, Save.ReturnValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(new_TaxReturn_AlimonyReceived_CacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), db_TaxReturn_AlimonyReceived_TaxYear, db_TaxReturn_AlimonyReceived_TaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxReturn_AlimonyReceived, WebUID, Nothing, Nothing)
                End If

                If DBConn IsNot Nothing Then DBConn.CloseConn()
                DBConn.Dispose()
            End Try

        Finally
            ' Runs on every exit, including the security returns made before the hourglass was
            ' shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

End Namespace
