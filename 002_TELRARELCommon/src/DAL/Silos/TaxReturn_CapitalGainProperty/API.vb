Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CapitalGainProperty

''' <summary>
''' reads and saves the capital gain/loss property answer for a tax return; loaded results are
''' cached on this instance and reused across Get calls
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' BlockingCollection lets concurrent Get calls add cached items while others read the list
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_CapitalGainProperty"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' true only when exactly one cached item has this id; two items sharing an id give
            ' false
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim oResult As CacheItem = New CacheItem(TaxReturnID)
        oResult.ProcName = "usp_GetTaxReturn_CapitalGainProperty"
        oResult.RootName = "TaxReturn_CapitalGainProperty"
        oResult.RootDisplayName = "TDO"

        Dim cacheUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' returns before touching the cache or database, so no query runs without a user when
            ' row security is on
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                'current user row security requires a logged on user
                oResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return oResult
            End If

            If WebUID.HasValue Then

                'validate the logged on user
                Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    'validations are not iterated so if webuid is provided and is not valid then return an error
                    oResult.Finalise(cacheUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return oResult
                End If

                ' a successful user lookup is expected to return at least one row, as row 0 is
                ' read unchecked
                cacheUserName = result.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            'remove expired cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'loop through all cache items of this type providing the method's argument has been satisfied
            '(ordered by newest first)
            For Each item In (From x In CacheItemList Order By x.ExpiryDateTime Descending)

                ' both branches require an exact TaxReturnID match, so a truncated item is only
                ' reused for the identical request
                If item.IsMaxRows Then

                    'a cache item has been found but as it hit max rows we must ensure the current request
                    'is for an identical set of data (ie. same arguments) as otherwise it may be incomplete
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        'the current request is for an identical set of data
                        oResult = item
                        Exit For
                    End If

                Else

                    'a cache item has been found
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        'the current request is for an identical set of data (ie. same arguments)
                        oResult = item
                        Exit For
                    End If

                End If

            Next

            ' no cached item supplied data, so load it from the database
            If oResult.MasterData Is Nothing Then

                'a fresh record set is required so call the sql server
                oResult.CacheItemID = Date.Now.Ticks
                ' timeout, expiry and row limit all use the same key; keep them in step if it
                ' changes
                oResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainProperty)
                oResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainProperty)
                oResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainProperty)

                Dim oConn As New Framework.Connection
                Dim oComm As SqlClient.SqlCommand
                Dim oAdapter As New SqlClient.SqlDataAdapter
                Dim oDataTable As New DataTable
                Dim queryStartDateTime As Long = Date.Now.Ticks

                'define and write the procedure parameters to oResult for audit purposes (before security filtering is applied)
                oResult.Parameters = oResult.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'open db connection
                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConn.ConnectionError)
                    End If

                    'define command object and its parameters
                    oComm = New SqlClient.SqlCommand With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oResult.QueryTimeout, .CommandText = oResult.ProcName}
                    oComm.Parameters.AddRange(oResult.SQLParameters.ToArray)

                    'execute the command and load the data into our result object's datatable
                    oAdapter.SelectCommand = oComm
                    oDataTable.BeginLoadData() 'turns off notifications, index maintenance, and constraints while loading data
                    oAdapter.Fill(oDataTable)
                    oDataTable.EndLoadData()

                    ' e.g. MaxRows 500 and 501 rows fetched keeps the first 500 and flags
                    ' IsMaxRows; if MaxRows is Nothing the comparison is Nothing, treated as
                    ' false, so nothing is cut
                    If oDataTable.Rows.Count > oResult.MaxRows Then
                        oResult.IsMaxRows = True
                        oDataTable = oDataTable.AsEnumerable.Take(oResult.MaxRows.Value).CopyToDataTable
                    End If

                    oResult.MasterData = oDataTable
                    ' only reached when the fill succeeded, so failed loads are never cached; a
                    ' truncated table is cached with its IsMaxRows flag
                    CacheItemList.Add(oResult)

                    oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException

                    oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, ex, Nothing, False)

                Finally

                    'close connection
                    If oConn IsNot Nothing Then
                        oConn.CloseConn()
                    End If
                    oConn.Dispose()

                    oAdapter.Dispose()

                End Try

                ' a failed load returns the error without row security filtering or the max rows
                ' handler
                If Not oResult.Success Then
                    Return oResult
                End If

            End If

            ' fires every time a truncated item is served, including from the cache
            If oResult.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(oResult)
            End If

            'apply row and field level security before returning to client
            Return oResult.ApplyLinq(WebUID)

        Finally

            ' runs on every exit, including the early returns before the hour glass was shown
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' a missing TaxReturnID means insert; ClientID is used only for the row security check and is
    ''' not sent to the procedure
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, CapitalGainPropertyYNAnswerID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As Framework.ProcResult
        Dim procParameters As New List(Of SqlClient.SqlParameter)

        Dim oResult As Framework.ProcResult

        Dim cacheUserName As String = Nothing
        Dim isEdit As Boolean = TaxReturnID.HasValue
        ' default from the app; when a user is given, that user's own change log flag replaces it
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' InputOutput so the procedure can return the id of a new record; read back after
            ' execution as "@TaxReturnID"
            procParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            procParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CapitalGainPropertyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CapitalGainPropertyYNAnswerID))
            procParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            'define normalised ProcResult object
            oResult = New Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_CapitalGainProperty", .RootName = "TaxReturn_CapitalGainProperty", .Parameters = procParameters, .ProcType = Constants.Enums.ProcType.SAVE}

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                'current user row security requires a logged on user
                oResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return oResult
            End If

            If WebUID.HasValue Then
                'return error if current user is not authorised to perform Save operation

                'validate the logged on user
                Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    'validations are not iterated so if webuid is provided and is not valid then return an error
                    oResult.Finalise(cacheUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return oResult
                End If

                cacheUserName = result.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = result.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                'validate the full access role security permission
                result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                ' an error and an empty result both stop the save; permission requires at least
                ' one returned row
                If Not result.Success Then
                    'validations are not iterated so if webuid is provided and is not valid then return an error
                    oResult.Finalise(cacheUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return oResult
                ElseIf GeneralHelpers.IsEmpty(result.Data) Then
                    oResult.Finalise(cacheUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return oResult
                End If

                'validate the row security ...
                'validations are iterated so if ClientID value is provided (and webuid hasn't already failed) then a row must be returned
                'the current webuser must have the required role permissions and must have create/edit row permission for the provided ClientID
                result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not result.Success Then
                    'validations are not iterated so if webuid is provided and is not valid then return an error
                    oResult.Finalise(cacheUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return oResult
                ElseIf GeneralHelpers.IsEmpty(result.Data) Then
                    oResult.Finalise(cacheUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return oResult
                End If

            End If

            ' shown only once every security check has passed; the outer Finally hides it on every
            ' path
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim oChangeLogHelper As New DAL.Helpers.ChangeLogHelper(isEdit, False, False)

            Dim oCacheItem As CacheItem = Nothing

            Dim From_TaxReturnFriendlyTitlePersonID As Integer?
            Dim From_TaxReturnFriendlyTitlePersonName As String

            Dim storedBefore_TaxReturnID As Integer?
            Dim storedBefore_CapitalGainPropertyYNAnswerID As Integer?

            ' for an insert both stored values stay Nothing, so every supplied value is logged as
            ' a change
            If hasChangeLog Then

                If isEdit Then
                    ' goes through Get, so the prior values may come from the cache and are
                    ' filtered by this user's row security
                    oCacheItem = RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.Get(TaxReturnID, WebUID)
                    ' failing to read the prior values aborts before the database is written
                    If Not oCacheItem.Success Then
                        oResult.Finalise(Nothing, Nothing, oCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return oResult
                    ElseIf GeneralHelpers.IsNotEmpty(oCacheItem.Data) Then
                        storedBefore_TaxReturnID = oCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        storedBefore_CapitalGainPropertyYNAnswerID = oCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.CAPITALGAINPROPERTYYNANSWERID)
                    End If
                End If

                oChangeLogHelper.Compare("TaxReturnID", TaxReturnID, storedBefore_TaxReturnID, Nothing, Nothing, False)

                ' answer names are looked up for both sides so the log shows names rather than
                ' ids; a lookup with no row yields Nothing
                oChangeLogHelper.Compare("Capital Gains/Losses (Property)?", CapitalGainPropertyYNAnswerID, storedBefore_CapitalGainPropertyYNAnswerID,
                                         If(Not CapitalGainPropertyYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CapitalGainPropertyYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                                         If(Not storedBefore_CapitalGainPropertyYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, storedBefore_CapitalGainPropertyYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                                         False)

            End If

            Dim oConn As New Framework.Connection
            Dim oComm As SqlClient.SqlCommand
            Dim queryStartDateTime As Long = Date.Now.Ticks

            Try
                'open db connection
                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                End If

                'define command object and execute it ...
                oComm = New SqlClient.SqlCommand With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_CapitalGainProperty), .CommandText = oResult.ProcName}

                'add remaining params to the command object
                oComm.Parameters.AddRange(procParameters.ToArray)
                'now execute the command
                oComm.ExecuteNonQuery()

                ' the throw is caught below and finalised as a failure, so no change log is
                ' written
                If oComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                Else
                    oResult.ReturnValue = CType(oComm.Parameters("@TaxReturnID").Value, Integer?)
                End If

                'update the cache expiry for this entity
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_CapitalGainProperty)
                End If

                oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException

                oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception

                oResult.Finalise(cacheUserName, queryStartDateTime, Nothing, ex, Nothing, False)

            Finally

                ' in Finally, so related cache is expired whether or not the save succeeded, and
                ' before the re-read below
                CacheExpiry.ExpireSaveRelatedCache()

                ' logged only after a successful save with at least one difference; action is 2
                ' for an edit and 1 for an insert
                If hasChangeLog AndAlso oResult.Success AndAlso oChangeLogHelper.HasChanges Then

                    ' ReturnValue holds the procedure's id, so an insert is re-read by its new id
                    ' to get the full name for the log
                    Dim savedCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.Get(oResult.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), oChangeLogHelper.ChangeText, oResult.ReturnValue, GeneralHelpers.SafeRows(savedCacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), From_TaxReturnFriendlyTitlePersonID, From_TaxReturnFriendlyTitlePersonName, Constants.Enums.DBChangeLogKey.TaxReturn_CapitalGainProperty, WebUID, Nothing, Nothing)

                End If

                'close connection
                If oConn IsNot Nothing Then
                    ' the connection stays open until after the change log has been written
                    oConn.CloseConn()
                End If
                oConn.Dispose()

            End Try

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

        Return oResult

    End Function

End Class

End Namespace
