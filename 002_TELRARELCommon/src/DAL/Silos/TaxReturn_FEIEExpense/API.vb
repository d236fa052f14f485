' Reads and saves a tax return's FEIE expense answer through two stored procedures, keeping read
' results in an in-memory cache on the instance. Get skips the database when row security applies
' and no WebUID is given, and otherwise looks up the caller's composite user name. It then drops
' expired entries from CacheItemList and reuses the newest match by TaxReturnID, or runs the read
' procedure and caches a result trimmed to the configured maximum rows. Save resolves the user,
' checks role and row permissions, and builds a change log from the current values read through
' Get. It then runs the save procedure, expires related caches and writes the change log, and both
' methods invoke the hide-hourglass callback in an outer Finally on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_FEIEExpense
Public Class API

#Region "Properties"

    ''' <summary>
    ''' Set once by the constructor and used for every connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe collection shared by every Get call on this instance: expired items are taken
    ''' out and fresh query results are appended.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_FEIEExpense"

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Cache Management"

    ''' <summary>
    ''' Exposes the ability for another class to check whether an item exists in cache for the given id
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' The count runs over the live collection, so the property returns True only when
            ' exactly one item has this CacheItemID; zero or duplicate matches give False.
            Dim cacheCounts = (From item In CacheItemList Where item.CacheItemID = id).Count()
            CacheExists = (cacheCounts = 1)
        End Get
    End Property

#End Region

#Region "Get CacheItem"

    ''' <summary>
    ''' Returns the item for TaxReturnID from cache or from a fresh query; database errors in the
    ''' query are caught and recorded on the item through Finalise rather than thrown.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' This new item is replaced by any cached match found below, so the procedure and root
        ' names set here only take effect when a fresh query is run.
        Dim cacheItem As New CacheItem(TaxReturnID)
        cacheItem.ProcName = "usp_GetTaxReturn_FEIEExpense"
        cacheItem.RootName = "TaxReturn_FEIEExpense"
        cacheItem.RootDisplayName = "TDO"

        Dim compositeUserName As String = Nothing

        ' Activity time is stamped on every call, including the early returns below.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Do not make DAL call if RowSecurity is being applied at DAL level (i.e. not applied at proc/view)
            ' and user is not logged in (i.e. no WebUID)
            If RENNONOR.IsRowSecurity AndAlso
                        Not WebUID.HasValue _
                        Then
                ' The item is finalised with no user, timing, data or error, so the caller gets an
                ' empty result without any database round trip.
                cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItem
            End If

            ' Look up username so that we can pass it directly into proc [20170308]
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not userResult.Success Then
                    cacheItem.Finalise(compositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItem
                Else
                    ' Takes the first row of the user lookup; the name is passed to Finalise on
                    ' both success and failure from here on.
                    compositeUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            '' Expiry
            For n = 1 To CacheItemList.Count
                ' Rotates the collection once: each of the items present when Count was read is
                ' taken and re-added only if its expiry is still in the future, e.g. three items
                ' with one expired give three takes and two adds.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '' Look for cached item
            For Each item In (From fil In CacheItemList Order By fil.ExpiryDateTime Descending)
                ' Items are scanned newest expiry first so the most recently cached match wins; in
                ' both branches the match is made on TaxReturnID with GeneralHelpers.ExactMatch.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            '' Check data exists
            If cacheItem.MasterData Is Nothing Then
                ' Empty MasterData means no cached hit; the current tick count gives the new item
                ' an id that CacheExists can find once the item is added.
                cacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row limit are all looked up per procedure from the
                ' data layer.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_FEIEExpense)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_FEIEExpense)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_FEIEExpense)

                Dim dbConn As New Connection
                Dim sqlCmd As SqlCommand
                Dim sqlDA As New SqlDataAdapter
                Dim sqlDT As New DataTable
                Dim startDateTime = DateTime.Now.Ticks
                ' Keeps the parameters built from the item's TaxReturnID on the item alongside its
                ' data.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    ' The hourglass is shown only when a real query runs; the outer Finally hides
                    ' it either way.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an exception so the catch blocks below record it
                        ' on the item like any other failure.
                        Throw New Exception(dbConn.ConnectionError)
                    End If
                    sqlCmd = New SqlCommand With {
                        .Connection = dbConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    sqlDA.SelectCommand = sqlCmd
                    ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
                    ' constraint checks while Fill loads rows.
                    sqlDT.BeginLoadData()
                    sqlDA.Fill(sqlDT)
                    sqlDT.EndLoadData()

                    ' Check whether stored proc has returned full resultset (considering maxrows [10001]). 
                    If sqlDT.Rows.Count > cacheItem.MaxRows Then
                        ' With MaxRows 10000 and 10001 rows returned, the item is flagged and only
                        ' the first 10000 rows are kept; if MaxRows has no value the comparison is
                        ' not True and nothing is trimmed.
                        cacheItem.IsMaxRows = True
                        sqlDT = sqlDT.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    cacheItem.MasterData = sqlDT
                    ' Only a successful fill reaches this line, so failed queries are never added
                    ' to the cache.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(compositeUserName, startDateTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go into a different Finalise argument from general exceptions,
                    ' keeping the two kinds apart on the result.
                    cacheItem.Finalise(compositeUserName, startDateTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(compositeUserName, startDateTime, Nothing, ex, Nothing, False)
                Finally
                    If dbConn IsNot Nothing Then
                        ' The connection is closed and the adapter disposed whether the query
                        ' succeeded or failed.
                        dbConn.CloseConn()
                    End If
                    dbConn.Dispose()
                    sqlDA.Dispose()
                End Try

                If Not cacheItem.Success Then
                    ' A failed fresh query returns here, so neither the max-rows callback nor
                    ' ApplyLinq runs for it.
                    Return cacheItem
                End If
            End If

            If cacheItem.IsMaxRows Then
                ' Runs for cached hits as well, because IsMaxRows stays on the cached item.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' The caller receives what ApplyLinq produces for this WebUID, while the cache holds
            ' the item as stored before that step.
            Return cacheItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' A TaxReturnID with no value makes this a create rather than an edit; ClientID is used only
    ''' in the row-security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, FEIEExpenseYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim parameterList As New List(Of SqlParameter)
        Dim compositeUserName As String = Nothing
        Dim isEdit As Boolean = TaxReturnID.HasValue
        ' The global change-log setting applies unless a WebUID is given, in which case the user's
        ' own setting replaces it.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' InputOutput lets the procedure send back the record's id, which is read after
            ' execution.
            parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameterList.Add(ParameterHelper.CreateParameter("FEIEExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FEIEExpenseYNAnswerID))
            parameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            Dim saveResult As New ProcResult With {
                .ProcName = "usp_SaveTaxReturn_FEIEExpense",
                .RootName = "TaxReturn_FEIEExpense",
                .Parameters = parameterList,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Do not make DAL call if RowSecurity is being applied at DAL level (i.e. not applied at proc/view)
            ' and user is not logged in (i.e. no WebUID)
            If RENNONOR.IsRowSecurity AndAlso
                Not WebUID.HasValue Then
                ' Same short-circuit as Get: with row security applied here and no user, nothing
                ' is saved or checked.
                saveResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return saveResult
            End If

            ' Look up username so that we can pass it directly into proc [20170308]
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not userResult.Success Then
                    saveResult.Finalise(compositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return saveResult
                Else
                    compositeUserName = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'Check the current user has full/edit permissions for this view type that allow edit
                    userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    ' A failed role lookup and an empty result both stop the save, the second with
                    ' an explicit permission message.
                    If Not userResult.Success Then
                        saveResult.Finalise(compositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    ElseIf GeneralHelpers.IsEmpty(userResult.Data) Then
                        saveResult.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If

                    ' Row security is checked for ClientID and this user, with the same two ways
                    ' of stopping the save.
                    userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not userResult.Success Then
                        saveResult.Finalise(compositeUserName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    ElseIf GeneralHelpers.IsEmpty(userResult.Data) Then
                        saveResult.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If
                End If
            End If

            ' The hourglass is shown only after every permission check has passed.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLog As New ChangeLogHelper(isEdit, False, False)
            Dim oldrowsData As CacheItem = Nothing
            Dim changeLogParentID As Integer? = Nothing
            Dim changeLogParentName As String = Nothing
            Dim oldrowsParentTaxReturnID As Integer? = Nothing
            Dim oldrowsFEIEExpenseYNAnswerID As Integer? = Nothing
            If hasChangeLog Then
                If isEdit Then
                    ' Old values are read through Get before the save, so they may come from
                    ' cache; a failed read stops the save.
                    oldrowsData = RENNONOR.DataLayer.TaxReturn_FEIEExpense.Get(TaxReturnID, WebUID)
                    If Not oldrowsData.Success Then
                        saveResult.Finalise(Nothing, Nothing, oldrowsData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If
                    ' When no existing row is found, the old values stay Nothing and the
                    ' comparison treats both fields as new.
                    If GeneralHelpers.IsNotEmpty(oldrowsData.Data) Then
                        oldrowsParentTaxReturnID = oldrowsData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        oldrowsFEIEExpenseYNAnswerID = oldrowsData.Data.Rows(0).Field(Of Integer?)(Fields.FEIEEXPENSEYNANSWERID)
                    End If
                End If
                changeLog.Compare("TaxReturnID", TaxReturnID, oldrowsParentTaxReturnID, Nothing, Nothing, False)
                ' Display names come from YNAnswer for each id that has a value; SafeRows with ?.
                ' yields Nothing when the lookup has no first row.
                changeLog.Compare("FEIE Expenses?", FEIEExpenseYNAnswerID, oldrowsFEIEExpenseYNAnswerID,
                                  If(FEIEExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FEIEExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                  If(oldrowsFEIEExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldrowsFEIEExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                  False)
            End If
    
            Dim db As New Connection
            Dim sqlCmd As SqlCommand
            Dim startDateTime = DateTime.Now.Ticks

            Try
                If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(db.ConnectionError)
                End If
                sqlCmd = New SqlCommand With {
                    .Connection = db.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_FEIEExpense),
                    .CommandText = saveResult.ProcName
                }
                ' The same parameter objects are attached, so the output value of TaxReturnID can
                ' be read from the command after execution.
                sqlCmd.Parameters.AddRange(parameterList.ToArray)
                sqlCmd.ExecuteNonQuery()

                ' A null output id is treated as a failure by throwing into the catch blocks
                ' below.
                If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                Else
                    ' Holds the new id on create or the existing id on edit, and is used below to
                    ' re-read the record for the change log.
                    saveResult.ReturnValue = sqlCmd.Parameters("@TaxReturnID").Value
                End If

                ' Only non-web callers record a cache expiry for this procedure.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_FEIEExpense)
                End If

                saveResult.Finalise(compositeUserName, startDateTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                saveResult.Finalise(compositeUserName, startDateTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                saveResult.Finalise(compositeUserName, startDateTime, Nothing, ex, Nothing, False)
            Finally
                ' Expire necessary tables from cache
                CacheExpiry.ExpireSaveRelatedCache()

                ' Save changelog entries if required
                If hasChangeLog AndAlso
                    saveResult.Success AndAlso
                    changeLog.HasChanges Then
                    ' Writes the change log only after a successful save with detected changes;
                    ' the saved record is re-read for its full name, and the entry passes 2 for an
                    ' edit and 1 for a create.
                    Dim saveresultChangeLog = RENNONOR.DataLayer.TaxReturn_FEIEExpense.Get(saveResult.ReturnValue, WebUID)

                    RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                  If(isEdit, 2, 1),
                                                  changeLog.ChangeText,
                                                  saveResult.ReturnValue,
                                                  GeneralHelpers.SafeRows(saveresultChangeLog.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                  changeLogParentID,
                                                  changeLogParentName,
                                                  Enums.DBChangeLogKey.TaxReturn_FEIEExpense,
                                                  WebUID,
                                                  Nothing,
                                                  Nothing)
                End If

                ' The connection is closed only after cache expiry and change logging, whatever
                ' the save outcome.
                If db IsNot Nothing Then
                    db.CloseConn()
                End If
                db.Dispose()
            End Try

            ' Failures are recorded on the result through Finalise rather than thrown, so callers
            ' check Success.
            Return saveResult

        Finally
            ' Runs on every exit, including early returns from the permission checks.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace

#Region "Extended Classes"
#End Region
