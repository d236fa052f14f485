' Reads and saves TaxReturn_IRSConsent2 data through stored procedures, keeping fetched result
' sets in an in-memory cache shared by all Get calls on one instance. Get checks the caller's
' WebUID and drops expired cache entries. It then reuses a cached item with a matching
' TaxReturnID, or else runs usp_GetTaxReturn_IRSConsent2 and caches the result, and it returns a
' copy filtered by ApplyLinq. Save checks role and row permissions, builds a change log by
' comparing the new values with those Get returns, runs usp_SaveTaxReturn_IRSConsent2 and reads
' back the saved TaxReturnID. Both methods report access and database failures through Finalise on
' the object they return.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_IRSConsent2
Public Class API
    ''' <summary>
    ''' Connection details used for every stored procedure call this instance makes.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A BlockingCollection with its default queue backing, so an item taken from the front and
    ''' added again goes to the back and the order of the others is kept.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_IRSConsent2"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or a duplicate ID gives False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Access and query failures come back as an item in an error state rather than as exceptions;
    ''' an exception from ApplyLinq is not caught here and reaches the caller.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
            Optional WebUID As Integer? = Nothing) As CacheItem

        Dim currentItem As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxReturn_IRSConsent2",
            .RootName = "TaxReturn_IRSConsent2",
            .RootDisplayName = "TDO"
        }
        ' Stays Nothing when no WebUID is given; passed to Finalise as the acting user.
        Dim currentUser As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' With row security on, a call without a WebUID is finalised with the last flag set
            ' and returns no data instead of unfiltered rows.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return currentItem
            End If

            If WebUID.HasValue Then
                Dim result As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    currentItem.Finalise(currentUser, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return currentItem
                End If

                ' Reads the first row of the user lookup; this composite name is the user recorded
                ' on the result.
                currentUser = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Purges expired items. The count is fixed when the loop starts, and each pass takes
            ' one item from the front and adds it back at the end only if it has not expired, so
            ' every item is examined once; e.g. A, B (expired), C becomes A, C.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so when several items share a TaxReturnID the one cached last
            ' is used; truncated and complete items alike are reused only on an exact TaxReturnID
            ' match.
            For Each item In (From entry In CacheItemList
                                Order By entry.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        currentItem = item
                        Exit For
                    End If
                    Continue For
                End If
                If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    currentItem = item
                    Exit For
                End If
            Next

            ' MasterData is still unset only when no cached item matched, so the procedure must be
            ' run; the current tick count serves as the new item's ID.
            If currentItem.MasterData Is Nothing Then
                currentItem.CacheItemID = Date.Now.Ticks
                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_IRSConsent2)
                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_IRSConsent2)
                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_IRSConsent2)

                Dim dbConnection As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim resultTable As New DataTable
                Dim spStartTime As Long = Date.Now.Ticks
                ' Stored on the item for reference; the command below gets its own list from
                ' SQLParameters because an SqlParameter can belong to only one command's
                ' collection at a time.
                currentItem.Parameters = currentItem.SQLParameters

                Try
                    ' Shown just before the query; the outer Finally hides it on every exit,
                    ' including the early returns above.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                        _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                    cmd = New SqlCommand() With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = currentItem.QueryTimeout,
                            .CommandText = currentItem.ProcName
                        }

                    cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads the rows.
                    resultTable.BeginLoadData()
                    adapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    Dim rowCount As Integer = resultTable.Rows.Count

                    ' When MaxRows has no value the nullable comparison yields Nothing, which If
                    ' treats as False, so nothing is trimmed; e.g. MaxRows 500 with 620 rows keeps
                    ' the first 500 and sets IsMaxRows.
                    If rowCount > currentItem.MaxRows Then
                        currentItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
                    End If

                    ' The cache holds the full, unfiltered table; per-user filtering happens only
                    ' later in ApplyLinq.
                    currentItem.MasterData = resultTable
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(currentUser, spStartTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    currentItem.Finalise(currentUser, spStartTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    currentItem.Finalise(currentUser, spStartTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the query succeeded or not, so the connection and adapter are
                    ' released on every path.
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                    adapter.Dispose()
                End Try

                ' On failure the item itself is returned unfiltered, carrying its error state to
                ' the caller.
                If Not currentItem.Success Then Return currentItem
            End If

            ' Raised for truncated items whether they came from the cache or from the query just
            ' run.
            If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            ' Callers get a copy, filtered to the user's clients when a WebUID is given, so
            ' changes they make do not reach the cached table.
            Return currentItem.ApplyLinq(WebUID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' A TaxReturnID without a value marks an insert, and the procedure's output for that parameter
    ''' becomes ReturnValue; ClientID is used only for the row-security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?,
        IRSConsent2FirstName As String,
        IRSConsent2LastName As String,
        IRSConsent2YNAnswerID As Integer?,
        Optional WebUID As Integer? = Nothing,
        Optional ClientID As Integer? = Nothing) As ProcResult

        Dim paramList As New List(Of SqlParameter)
        Dim currentUser As String = Nothing

        Dim isUpdate As Boolean = TaxReturnID.HasValue
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Input and output, so the procedure can pass back the ID of the saved row.
            paramList.Add(ParameterHelper.CreateParameter(
                    "TaxReturnID",
                    SqlDbType.Int,
                    ParameterDirection.InputOutput,
                    TaxReturnID))

            paramList.Add(ParameterHelper.CreateParameter(
                    "IRSConsent2FirstName",
                    SqlDbType.VarChar,
                    ParameterDirection.Input,
                    IRSConsent2FirstName))

            paramList.Add(ParameterHelper.CreateParameter(
                    "IRSConsent2LastName",
                    SqlDbType.VarChar,
                    ParameterDirection.Input,
                    IRSConsent2LastName))

            paramList.Add(ParameterHelper.CreateParameter(
                    "IRSConsent2YNAnswerID",
                    SqlDbType.Int,
                    ParameterDirection.Input,
                    IRSConsent2YNAnswerID))

            paramList.Add(ParameterHelper.CreateParameter(
                    "WebUID",
                    SqlDbType.Int,
                    ParameterDirection.Input,
                    WebUID))

            Dim result As New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_IRSConsent2",
                    .RootName = "TaxReturn_IRSConsent2",
                    .Parameters = paramList,
                    .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE
                }

            ' With row security on, a save without a WebUID is finalised with the last flag set
            ' and nothing is written.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                'check edit access
                Dim dr As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not dr.Success Then
                    result.Finalise(currentUser, Nothing, dr.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                currentUser = dr.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The user's own setting replaces the global change-log flag for this save.
                hasChangeLog = dr.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' Full-access check for key 561 against the user's role ID; an empty result means
                ' the role may not edit this data.
                dr = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dr.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not dr.Success Then
                    result.Finalise(currentUser, Nothing, dr.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If GeneralHelpers.IsEmpty(dr.Data) Then
                    result.Finalise(currentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If

                ' Row-security check for the given ClientID with edit access requested; an empty
                ' result means the user may not edit that client's data.
                dr = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not dr.Success Then
                    result.Finalise(currentUser, Nothing, dr.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                If GeneralHelpers.IsEmpty(dr.Data) Then
                    result.Finalise(currentUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changes As New ChangeLogHelper(isUpdate, False, False)

            Dim taxReturn_IRSConsent2CacheItem As CacheItem = Nothing
            Dim existingClientID As Integer? = Nothing
            Dim existingClientName As String = Nothing
            Dim existingTaxReturnID As Integer? = Nothing
            Dim existingFirstName As String = Nothing
            Dim existingLastName As String = Nothing
            Dim existingConsentYNAnswerID As Integer? = Nothing

            ' Old values are needed only for the change log. For an update they are read through
            ' Get with the same WebUID, so the cache and client filtering apply; for an insert
            ' they stay Nothing and each new value is compared with Nothing.
            If hasChangeLog Then
                If isUpdate Then
                    taxReturn_IRSConsent2CacheItem = RENNONOR.DataLayer.TaxReturn_IRSConsent2.Get(TaxReturnID, WebUID)
                    If Not taxReturn_IRSConsent2CacheItem.Success Then
                        result.Finalise(Nothing, Nothing, taxReturn_IRSConsent2CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' When Get finds no row for this ID, the old values stay Nothing.
                    If GeneralHelpers.IsNotEmpty(taxReturn_IRSConsent2CacheItem.Data) Then
                        existingTaxReturnID =
                            taxReturn_IRSConsent2CacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        existingFirstName =
                            taxReturn_IRSConsent2CacheItem.Data.Rows(0).Field(Of String)(Fields.IRSCONSENT2FIRSTNAME)
                        existingLastName =
                            taxReturn_IRSConsent2CacheItem.Data.Rows(0).Field(Of String)(Fields.IRSCONSENT2LASTNAME)
                        existingConsentYNAnswerID =
                            taxReturn_IRSConsent2CacheItem.Data.Rows(0).Field(Of Integer?)(Fields.IRSCONSENT2YNANSWERID)
                    End If
                End If

                changes.Compare(Of Integer?)("TaxReturnID", TaxReturnID, existingTaxReturnID, Nothing, Nothing, False)
                changes.Compare(Of String)("First Name", IRSConsent2FirstName, existingFirstName, Nothing, Nothing, False)
                changes.Compare(Of String)("Last Name", IRSConsent2LastName, existingLastName, Nothing, Nothing, False)
                ' Answer IDs are also resolved to display names for the log; an ID without a value
                ' gives Nothing and no lookup is made.
                changes.Compare(Of Integer?)("Consent", IRSConsent2YNAnswerID, existingConsentYNAnswerID,
                        If(IRSConsent2YNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, IRSConsent2YNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(existingConsentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingConsentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
            End If

            Dim dbConnection As New Connection
            Dim cmd As SqlCommand
            ' Start time passed to Finalise with the outcome of the call.
            Dim spStartTime As Long = Date.Now.Ticks

            Try
                If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                    _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                cmd = New SqlCommand() With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRSConsent2),
                        .CommandText = result.ProcName
                    }

                cmd.Parameters.AddRange(paramList.ToArray)
                cmd.ExecuteNonQuery()

                ' A null output means the procedure reported no ID; treating it as a failure keeps
                ' a successful result from having no ReturnValue.
                If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                result.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)

                ' Only non-web clients record a cache-expiry entry for this procedure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRSConsent2)
                result.Finalise(currentUser, spStartTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                result.Finalise(currentUser, spStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(currentUser, spStartTime, Nothing, ex, Nothing, False)
            Finally
                ' Runs after every attempt, whether the save succeeded or failed.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The log is written only after a successful save that changed something; the
                ' saved row is read back by its returned ID only to get its full name for the
                ' entry.
                If hasChangeLog AndAlso result.Success AndAlso changes.HasChanges Then
                    Dim savedTaxReturn_IRSConsent2CacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_IRSConsent2.Get(result.ReturnValue, WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(
                            Nothing,
                            If(isUpdate, ChangeLogType.Update, ChangeLogType.Insert),
                            changes.ChangeText,
                            result.ReturnValue,
                            GeneralHelpers.SafeRows(savedTaxReturn_IRSConsent2CacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                            existingClientID,
                            existingClientName,
                            Constants.Enums.DBChangeLogKey.TaxReturn_IRSConsent2,
                            WebUID,
                            Nothing,
                            Nothing)
                End If

                If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                dbConnection.Dispose()
            End Try

            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
