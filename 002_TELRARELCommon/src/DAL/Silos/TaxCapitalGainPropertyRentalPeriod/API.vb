' Reads, saves and deletes rental period records through stored procedures, with reads going
' through an in-memory cache held by each instance. Get, Save and Delete follow the same order:
' stamp RENNONOR.LastActivityDateTime, run user, role and row security checks when a WebUID is
' given, open a new Connection with the credentials from the constructor, run the procedure, and
' record the outcome with Finalise on the returned CacheItem or ProcResult. Exceptions raised
' while the procedure runs are caught and stored in that result rather than passed to the caller.
' Save and Delete read the record back through
' RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get to build change-log text, and they
' call CacheExpiry after every attempt, whether it succeeded or not.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod
''' <summary>
''' The cache list is an instance property, not Shared, so two instances built with the same
''' credentials keep separate caches.
''' </summary>
Public Class API

    ''' <summary>
    ''' Set once by the constructor and passed to every OpenConn call in Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A thread-safe bag with no lookup by key. Get prunes expired entries by taking each item out
    ''' and adding back only the live ones, appends each fresh load, and sorts by ExpiryDateTime
    ''' when it searches.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCapitalGainPropertyRentalPeriod"

    ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID. Zero matches or duplicate IDs both
            ' give False. Get sets IDs from DateTime.Now.Ticks.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached entry whose ID matches, or loads a new one from
    ''' usp_GetTaxCapitalGainPropertyRentalPeriod. Either way the result passes through ApplyLinq
    ''' with the WebUID. A Nothing ID is matched by whatever GeneralHelpers.ExactMatch treats as
    ''' equal.
    ''' </summary>
    Public Function [Get](Optional TaxCapitalGainPropertyRentalPeriodID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' The requested ID goes to the constructor. This item is replaced by a cached one if the
        ' cache search below finds a match; otherwise it becomes the item that is loaded and
        ' cached.
        Dim returnCacheItem As New CacheItem(TaxCapitalGainPropertyRentalPeriodID)

        returnCacheItem.ProcName = "usp_GetTaxCapitalGainPropertyRentalPeriod"
        returnCacheItem.RootName = "TaxCapitalGainPropertyRentalPeriod"
        returnCacheItem.RootDisplayName = "TaxCapitalGainPropertyRentalPeriod"

        Dim secureUserName As String = Nothing

        ' Stamped before any check, so calls that are rejected or answered from the cache still
        ' count as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            '>>END OF STANDARD CODE

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                ' With row security on and no WebUID, the method returns at once without touching
                ' the cache or the database. This is the only path in Get that passes True as the
                ' last Finalise argument.
                returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnCacheItem

            End If

            If WebUID.HasValue Then

                ' On success Rows(0) is read directly. The composite user name is then passed to
                ' every later Finalise, so the outcome is recorded against that user.
                Dim securityUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not securityUser.Success Then

                    returnCacheItem.Finalise(secureUserName, Nothing, securityUser.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return returnCacheItem

                Else

                    secureUserName = securityUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If

            End If

            ' The loop runs Count times, using the count taken at the start. Each pass takes one
            ' item and puts it back only if it has not expired. Example: three entries, one of
            ' them expired, leaves two entries after the loop.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Searching from the latest expiry down means the most recently loaded entry wins when
            ' two entries share an ID.
            For Each item In (From ci In Me.CacheItemList Order By ci.ExpiryDateTime Descending)

                ' Truncated and complete entries are both reused only on an exact ID match. A
                ' reused truncated entry keeps IsMaxRows set, so the max-rows handler near the end
                ' still fires for it.
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyRentalPeriodID, TaxCapitalGainPropertyRentalPeriodID) Then
                        Continue For
                    End If
                    returnCacheItem = item
                    Exit For
                Else

                    If GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyRentalPeriodID, TaxCapitalGainPropertyRentalPeriodID) Then

                        returnCacheItem = item
                        Exit For
                    End If
                End If

            Next

            ' Only an item that was not found in the cache still has no MasterData, so this branch
            ' means a cache miss.
            If returnCacheItem.MasterData Is Nothing Then

                ' The tick count gives the new entry an ID that CacheExists can look up.
                returnCacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row limit are looked up per procedure from the data
                ' layer, not fixed in this class.
                returnCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod)
                returnCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod)
                returnCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod)

                Dim conn As New Connection
                Dim sda As New SqlDataAdapter
                Dim dt As New DataTable
                Dim sw0 As Long = DateTime.Now.Ticks

                returnCacheItem.Parameters = returnCacheItem.SQLParameters

                Try

                    ' The hour glass is shown only when a database round trip is needed. The outer
                    ' Finally hides it on every exit.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' OpenConn reports failure by returning False. Throwing here sends
                    ' ConnectionError into the general catch, so it is stored in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnCacheItem.QueryTimeout, .CommandText = returnCacheItem.ProcName}
                    cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

                    sda.SelectCommand = cmd
                    dt.BeginLoadData()
                    sda.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count

                    ' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the
                    ' first 500 rows. If MaxRows has no value, the nullable comparison gives
                    ' Nothing, If treats that as False, and nothing is cut.
                    If rowCount > returnCacheItem.MaxRows Then
                        returnCacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(returnCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    returnCacheItem.MasterData = dt

                    ' Only successful loads reach this line, so failed queries are never cached
                    ' and the next call retries them.
                    CacheItemList.Add(returnCacheItem)

                    ' sw0 holds the start ticks, so Finalise can time the call.
                    returnCacheItem.Finalise(secureUserName, sw0, Nothing, Nothing, Nothing, False)

                Catch dbEx As SqlException

                    returnCacheItem.Finalise(secureUserName, sw0, Nothing, Nothing, dbEx, False)

                Catch ex As Exception

                    returnCacheItem.Finalise(secureUserName, sw0, Nothing, ex, Nothing, False)

                Finally

                    ' Both the connection and the adapter are released whether the fill succeeded
                    ' or threw.
                    If conn IsNot Nothing Then conn.CloseConn()

                    conn.Dispose()
                    sda.Dispose()

                End Try

                ' A failed load returns without calling ApplyLinq or the max-rows handler.
                If Not returnCacheItem.Success Then Return returnCacheItem

            End If

            ' Fires for truncated results from both the cache and a fresh load, so the UI can
            ' report that rows were cut.
            If returnCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(returnCacheItem)

            Return returnCacheItem.ApplyLinq(WebUID)

        Finally

            ' Runs on every exit, including the early returns made before the hour glass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#Region "Write"

    ''' <summary>
    ''' A Nothing ID means insert and a value means update. The saved ID comes back in ReturnValue.
    ''' ClientID is used only for the row security check.
    ''' </summary>
    Public Function Save(TaxCapitalGainPropertyRentalPeriodID As Integer?, TaxCapitalGainPropertyID As Integer?, StartDate As Date?, EndDate As Date?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim secureUserName As String = Nothing
        ' Decides the ChangeLogHelper mode, whether old values are read, and the change type
        ' passed to ChangeLog.Save (2 for update, 1 for insert).
        Dim isUpdate As Boolean = TaxCapitalGainPropertyRentalPeriodID.HasValue

        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput, so the procedure can write back the ID of a newly inserted row. That
            ' value is read after ExecuteNonQuery.
            parameters.Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyRentalPeriodID", SqlDbType.Int, ParameterDirection.InputOutput, TaxCapitalGainPropertyRentalPeriodID))
            parameters.Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID))
            parameters.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
            parameters.Add(ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, EndDate))
            parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' The same parameter list is given to the command later, so ProcResult.Parameters
            ' shows what was actually sent.
            Dim returnProcResult As New ProcResult With {.ProcName = "usp_SaveTaxCapitalGainPropertyRentalPeriod", .RootName = "TaxCapitalGainPropertyRentalPeriod", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

            'CHECK SECURITY

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                ' Same short-circuit as in Get: no WebUID under row security ends the call before
                ' any database work.
                returnProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnProcResult

            End If

            If WebUID.HasValue Then

                Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then

                    returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnProcResult

                Else

                    secureUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own HASCHANGELOG setting replaces the global RENNONOR.HasChangeLog
                    ' for this call.
                    hasChangeLog = result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Checks whether the user's role has full access for the fixed key 561. A
                    ' successful but empty result counts as denied.
                    result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not result.Success Then

                        returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult

                    ElseIf GeneralHelpers.IsEmpty(result.Data) Then

                        returnProcResult.Finalise(secureUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return returnProcResult

                    End If

                    ' The row check is run for the given ClientID. An empty result refuses the
                    ' save with its own message.
                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not result.Success Then

                        returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult

                    ElseIf GeneralHelpers.IsEmpty(result.Data) Then

                        returnProcResult.Finalise(secureUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return returnProcResult

                    End If

                End If

            End If

            'END CHECK SECUTIY

            'Optional Disable the hour glass...

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built in update or insert mode, so Compare can word the change text to match.
            Dim changeLogHelper As New ChangeLogHelper(isUpdate, False, False)

            Dim item As CacheItem = Nothing
            Dim Cache_TaxCapitalGainPropertyRentalPeriodID As Integer? = Nothing
            Dim Cache_TAXCAPITALGAINPROPERTYID As Integer? = Nothing
            Dim Cache_STARTDATE As Date? = Nothing
            Dim Cache_ENDDATE As Date? = Nothing

            ' Old values are read only for updates. On insert the Cache_ variables stay Nothing,
            ' so each field is compared against Nothing.
            If hasChangeLog Then

                If isUpdate Then

                    ' Reads through the data layer's own Get with the same WebUID, so the old
                    ' values go through the same cache and security filtering as any read.
                    item = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get(TaxCapitalGainPropertyRentalPeriodID, WebUID)
                    If Not item.Success Then

                        ' If the old values cannot be read, the save is abandoned before the
                        ' procedure runs.
                        returnProcResult.Finalise(Nothing, Nothing, item.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult

                    ElseIf GeneralHelpers.IsNotEmpty(item.Data) Then

                        Cache_TaxCapitalGainPropertyRentalPeriodID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYRENTALPERIODID)
                        Cache_TAXCAPITALGAINPROPERTYID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID)
                        Cache_STARTDATE = item.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                        Cache_ENDDATE = item.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)

                    End If

                End If

                changeLogHelper.Compare("TaxCapitalGainPropertyRentalPeriodID", TaxCapitalGainPropertyRentalPeriodID, Cache_TaxCapitalGainPropertyRentalPeriodID, Nothing, Nothing, False)
                ' Besides the raw IDs, the property's full name is looked up for both the new and
                ' the old ID, so the log shows readable names. A Nothing ID skips its lookup.
                changeLogHelper.Compare("Property", TaxCapitalGainPropertyID, Cache_TAXCAPITALGAINPROPERTYID, If(TaxCapitalGainPropertyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(TaxCapitalGainPropertyID, Nothing, False, False, WebUID).Data, 0)?.Field(Of String)(TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing), If(Cache_TAXCAPITALGAINPROPERTYID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(Cache_TAXCAPITALGAINPROPERTYID, Nothing, False, False, WebUID).Data, 0)?.Field(Of String)(TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing), False)
                ' Only the date comparisons pass True as the last argument.
                changeLogHelper.Compare("Date Started//Or Incorporated", StartDate, Cache_STARTDATE, Nothing, Nothing, True)
                changeLogHelper.Compare("End//Date", EndDate, Cache_ENDDATE, Nothing, Nothing, True)

            End If

            Dim conn As New Connection
            Dim sw0 As Long = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                ' Create the command
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxCapitalGainPropertyRentalPeriod), .CommandText = returnProcResult.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull output means the procedure did not report the row, so the call is
                ' treated as failed through the general catch.
                If cmd.Parameters("@TaxCapitalGainPropertyRentalPeriodID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxCapitalGainPropertyRentalPeriodID")
                returnProcResult.ReturnValue = cmd.Parameters("@TaxCapitalGainPropertyRentalPeriodID").Value

                ' Only non-web runs save a cache-expiry record for this procedure. Web runs do
                ' nothing here.
                If RENNONOR.IsWeb Then

                Else

                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxCapitalGainPropertyRentalPeriod)

                End If

                returnProcResult.Finalise(secureUserName, sw0, Nothing, Nothing, Nothing, False)

            Catch dbEx As SqlException

                returnProcResult.Finalise(secureUserName, sw0, Nothing, Nothing, dbEx, False)

            Catch ex As Exception

                returnProcResult.Finalise(secureUserName, sw0, Nothing, ex, Nothing, False)

            Finally

                ' Related cache is expired even when the save failed, because this is in the
                ' Finally.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The change log is written only after a successful save that changed something.
                ' The record is read again by the returned ID, so a newly inserted row supplies
                ' its full name and tax return.
                If hasChangeLog AndAlso returnProcResult.Success AndAlso changeLogHelper.HasChanges Then

                    Dim changeLogItem As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get(returnProcResult.ReturnValue, WebUID)
                    Dim taxreturnID As Integer? = Nothing
                    Dim taxReturnText As String = Nothing

                    ' SafeRows yields Nothing when no row came back, so the tax return ID and its
                    ' text stay Nothing.
                    taxreturnID = GeneralHelpers.SafeRows(changeLogItem.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If taxreturnID.HasValue Then
                        taxReturnText = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(taxreturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLogHelper.ChangeText, returnProcResult.ReturnValue, GeneralHelpers.SafeRows(changeLogItem.Data, 0)?.Field(Of String)(Fields.RENTALPERIODFULLNAME), taxreturnID, taxReturnText, Enums.DBChangeLogKey.TaxCapitalGainPropertyRentalPeriod, WebUID, Nothing, Nothing)
                End If

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            ' Returning inside the outer Try still lets the Finally hide the hour glass.
            Return returnProcResult

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' The ID is input only here; unlike Save, nothing is read back from the procedure.
    ''' </summary>
    Public Function Delete(TaxCapitalGainPropertyRentalPeriodID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim secureUserName As String = Nothing
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            parameters.Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyRentalPeriodID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyRentalPeriodID))
            parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim returnProcResult As New ProcResult With {.ProcName = "usp_DeleteTaxCapitalGainPropertyRentalPeriod", .RootName = "TaxCapitalGainPropertyRentalPeriod", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}

            'CHECK SECURITY

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                returnProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnProcResult

            End If

            If WebUID.HasValue Then

                Dim result = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then

                    returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnProcResult

                Else

                    secureUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own HASCHANGELOG setting replaces the global RENNONOR.HasChangeLog
                    ' for this call.
                    hasChangeLog = result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not result.Success Then

                        returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult

                    ElseIf GeneralHelpers.IsEmpty(result.Data) Then

                        returnProcResult.Finalise(secureUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return returnProcResult

                    End If

                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not result.Success Then

                        returnProcResult.Finalise(secureUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return returnProcResult

                    ElseIf GeneralHelpers.IsEmpty(result.Data) Then

                        returnProcResult.Finalise(secureUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return returnProcResult

                    End If
                End If
            End If

            'END CHECK SECUTIY

            'Optional Disable the hour glass...

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Built in delete mode, so each Compare below records a removed value.
            Dim changeLogHelper As New ChangeLogHelper(False, True, False)

            Dim item As CacheItem = Nothing
            Dim ChangeLog_TaxReturnID As Integer? = Nothing
            Dim ChangeLog_TaxReturnFullName As String = Nothing
            Dim Cache_TaxCapitalGainPropertyRentalPeriodID As Integer? = Nothing
            Dim Cache_TAXCAPITALGAINPROPERTYID As Integer? = Nothing
            Dim Cache_STARTDATE As Date? = Nothing
            Dim Cache_ENDDATE As Date? = Nothing

            ' Old values are captured before the delete procedure runs, because the log entry is
            ' built from them afterwards.
            If hasChangeLog Then

                item = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get(TaxCapitalGainPropertyRentalPeriodID, WebUID)
                If Not item.Success Then

                    returnProcResult.Finalise(Nothing, Nothing, item.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnProcResult

                End If

                ' Read whether or not a row came back; SafeRows gives Nothing for a missing row,
                ' so no tax return lookup is made.
                ChangeLog_TaxReturnID = GeneralHelpers.SafeRows(item.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                If ChangeLog_TaxReturnID.HasValue Then
                    ChangeLog_TaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(ChangeLog_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                If GeneralHelpers.IsNotEmpty(item.Data) Then

                    Cache_TaxCapitalGainPropertyRentalPeriodID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYRENTALPERIODID)
                    Cache_TAXCAPITALGAINPROPERTYID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID)
                    Cache_STARTDATE = item.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)
                    Cache_ENDDATE = item.Data.Rows(0).Field(Of Date?)(Fields.ENDDATE)

                    ' Each Compare passes Nothing as the new value against the stored one,
                    ' recording every field as removed.
                    changeLogHelper.Compare("TaxCapitalGainPropertyRentalPeriodID", Nothing, Cache_TaxCapitalGainPropertyRentalPeriodID, Nothing, Nothing, False)
                    changeLogHelper.Compare("Property", Nothing, Cache_TAXCAPITALGAINPROPERTYID, Nothing, If(Cache_TAXCAPITALGAINPROPERTYID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(Cache_TAXCAPITALGAINPROPERTYID, Nothing, False, False, WebUID).Data, 0)?.Field(Of String)(TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing), False)
                    changeLogHelper.Compare("Date Started//Or Incorporated", Nothing, Cache_STARTDATE, Nothing, Nothing, True)
                    changeLogHelper.Compare("End//Date", Nothing, Cache_ENDDATE, Nothing, Nothing, True)

                End If

            End If

            Dim conn As New Connection
            Dim sw0 As Long = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                ' Create the command
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxCapitalGainPropertyRentalPeriod), .CommandText = returnProcResult.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)

                cmd.ExecuteNonQuery()

                If RENNONOR.IsWeb Then

                Else

                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxCapitalGainPropertyRentalPeriod)

                End If

                ' Logged only when the change log is on and a row was read before the delete.
                ' Unlike Save, this runs inside the Try before Finalise, so an exception while
                ' logging lands in the catch blocks.
                If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(item.Data) Then
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changeLogHelper.ChangeText, Cache_TaxCapitalGainPropertyRentalPeriodID, item.Data.Rows(0).Field(Of String)(Fields.RENTALPERIODFULLNAME), ChangeLog_TaxReturnID, ChangeLog_TaxReturnFullName, Enums.DBChangeLogKey.TaxCapitalGainPropertyRentalPeriod, WebUID, Nothing, Nothing)
                End If

                returnProcResult.Finalise(secureUserName, sw0, Nothing, Nothing, Nothing, False)

            Catch dbEx As SqlException

                returnProcResult.Finalise(secureUserName, sw0, Nothing, Nothing, dbEx, False)

            Catch ex As Exception

                returnProcResult.Finalise(secureUserName, sw0, Nothing, ex, Nothing, False)

            Finally

                ' Delete-related cache is expired on success and failure alike, before the
                ' connection is closed.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return returnProcResult

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
