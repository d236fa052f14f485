' Reads, saves and deletes client price rows through the stored procedures usp_GetClientPrice,
' usp_SaveClientPrice and usp_DeleteClientPrice, and keeps read results in an in-memory cache held
' by the instance. Get first drops expired entries, then reuses a matching cached item or runs the
' procedure and caches a successful result. Save and Delete each open their own connection, run
' the procedure, and then expire related cache through CacheExpiry. When RENNONOR.HasChangeLog is
' set, both read the current row through Get before the write so ChangeLogHelper can compare old
' and new values, and they write a ChangeLog record after the write. Every public method records
' the time in RENNONOR.LastActivityDateTime and invokes the hourglass hide callback on exit.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ClientPrice
    Public Class API
        ''' <summary>
        ''' Server, database, user name and password used for every connection this instance opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cache shared by every Get on this instance; entries are removed only by the expiry pass
        ''' at the start of Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientPrice"

        ''' <summary>
        ''' True only when exactly one cached item carries this id, so two items with the same id
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a CacheItem for the given ClientPriceID, taken from the cache or loaded from
        ''' usp_GetClientPrice. With no ID, Nothing is passed through as the criteria. On a load
        ''' failure, the item is returned with its failure state set by Finalise, and it is not
        ''' cached.
        ''' </summary>
        Public Function [Get](Optional ClientPriceID? As Integer = Nothing) As CacheItem

            Dim currentProcedureName As String = Nothing
            ' This item is the result unless the cache has a match; its MasterData stays Nothing
            ' until a load, which is how the code below decides whether to query.
            Dim cacheItemMatch As New CacheItem(ClientPriceID) With {.ProcName = "usp_GetClientPrice", .RootName = "ClientPrice", .RootDisplayName = "ClientPrice"}
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' Check for Cache expiry (run delete cache expiry function to expire older cache data)
                For n = 1 To CacheItemList.Count
                    ' Each pass takes one entry and puts it back only if its expiry is still
                    ' ahead. Count is read once when the loop starts, so each entry present at
                    ' that moment is looked at about once. For example, with three entries where
                    ' one is past ExpiryDateTime, two remain afterwards.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Get cache for criteria
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Entries are searched latest expiry first, so when several match, the one
                    ' cached most recently for the same lifetime wins. Both branches match on
                    ' ClientPriceID alone, so the IsMaxRows flag does not change which item is
                    ' chosen.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
                            cacheItemMatch = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
                            cacheItemMatch = item
                            Exit For
                        End If
                    End If
                Next

                ' Cached item unavailable, execute stored procedure
                If cacheItemMatch.MasterData Is Nothing Then

                    ' Setup CacheItem
                    cacheItemMatch.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row limit are read per procedure from the data
                    ' layer each time a load happens, not once per instance. CacheItemID comes
                    ' from the clock ticks, so two loads in the same tick would share an id, which
                    ' CacheExists then reports as False.
                    cacheItemMatch.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.StoredProcedure.usp_GetClientPrice)
                    cacheItemMatch.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.StoredProcedure.usp_GetClientPrice)
                    cacheItemMatch.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.StoredProcedure.usp_GetClientPrice)

                    Dim dbConnection As New Connection()
                    Dim dbCommand As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim dataTableLoad As New DataTable
                    ' Start time for Finalise, taken before the connection opens, so the logged
                    ' duration includes connecting.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' Pre-process parameters
                    cacheItemMatch.Parameters = cacheItemMatch.SQLParameters

                    ' Parameters is assigned before the query runs, so the item carries it even
                    ' when the load fails.
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open database connection
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an ordinary exception, so it is handled by the
                            ' general catch below rather than the SqlException one.
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        ' Populate command parameters
                        dbCommand = New SqlCommand() With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItemMatch.QueryTimeout,
                            .CommandText = cacheItemMatch.ProcName
                        }
                        dbCommand.Parameters.AddRange(cacheItemMatch.SQLParameters.ToArray)

                        ' Execute command
                        dataAdapter.SelectCommand = dbCommand
                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' adds rows; EndLoadData turns them back on afterwards.
                        dataTableLoad.BeginLoadData()
                        dataAdapter.Fill(dataTableLoad)

                        dataTableLoad.EndLoadData()

                        ' Populate MasterData from command
                        Dim rowCount = dataTableLoad.Rows.Count
                        ' MaxRows is nullable, so when it has no value the comparison is not True
                        ' and nothing is trimmed. With MaxRows = 500 and 501 rows returned,
                        ' IsMaxRows becomes True and only the first 500 rows are kept. Exactly 500
                        ' rows leave the flag False.
                        If rowCount > cacheItemMatch.MaxRows Then
                            cacheItemMatch.IsMaxRows = True
                            dataTableLoad = dataTableLoad.AsEnumerable().Take(cacheItemMatch.MaxRows.Value).CopyToDataTable()
                        End If
                        ' Only a table that loaded without an exception reaches the cache. On any
                        ' error the catch blocks run instead, and the Success value left by
                        ' Finalise decides the early return below.
                        cacheItemMatch.MasterData = dataTableLoad

                        ' Add new CacheItem to list
                        CacheItemList.Add(cacheItemMatch)

                        ' Finalise logging
                        cacheItemMatch.Finalise(currentProcedureName, startTicks)
                    Catch ex As SqlException
                        ' Capture (and log) database errors
                        cacheItemMatch.Finalise(currentProcedureName, startTicks, , , ex)
                    Catch ex As Exception
                        ' Capture (and log) other errors
                        cacheItemMatch.Finalise(currentProcedureName, startTicks, , ex)
                    Finally
                        ' Close DB connection and dispose objects
                        If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                        ' Dispose follows CloseConn on every path, including after a failed open.
                        dbConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' Return if error occurred
                    If Not cacheItemMatch.Success Then Return cacheItemMatch
                End If

                ' Trigger HandleDALIsMaxRows action if MasterData contains maximum row count (after caching)
                If cacheItemMatch.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemMatch)

                ' Return CacheItem object to caller
                [Get] = cacheItemMatch
            Finally
                ' Activate hourglass end
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Inserts when ClientPriceID is Nothing and updates otherwise. The returned ProcResult
        ''' carries the saved ID in ReturnValue. ClientID is accepted but not sent to the procedure.
        ''' </summary>
        Public Function Save(ClientPriceID? As Integer, EngagementLetterID? As Integer, ProjectTypeID? As Integer, ProjectComplexityID? As Integer, TaxYearFrom? As Integer, TaxYearTo? As Integer, FormQty? As Integer, ClientPrice? As Decimal, StandardPrice? As Decimal, Optional ClientID? As Integer = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim currentProcedureName As String = Nothing
            ' Fixed before anything runs. It chooses the ChangeLogHelper mode, whether existing
            ' values are fetched, and whether the log entry is UPDATE or INSERT.
            Dim isUpdate As Boolean = ClientPriceID.HasValue
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' Save proc parameters
                parameters.Add(ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceID))
                ' ClientPriceID above is InputOutput so the procedure can hand back the ID of a
                ' newly inserted row; the remaining values are input only and may be Nothing.
                parameters.Add(ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID))
                parameters.Add(ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
                parameters.Add(ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
                parameters.Add(ParameterHelper.CreateParameter("TaxYearFrom", SqlDbType.Int, ParameterDirection.Input, TaxYearFrom))
                parameters.Add(ParameterHelper.CreateParameter("TaxYearTo", SqlDbType.Int, ParameterDirection.Input, TaxYearTo))
                parameters.Add(ParameterHelper.CreateParameter("FormQty", SqlDbType.Int, ParameterDirection.Input, FormQty))
                parameters.Add(ParameterHelper.CreateParameter("ClientPrice", SqlDbType.Decimal, ParameterDirection.Input, ClientPrice))
                parameters.Add(ParameterHelper.CreateParameter("StandardPrice", SqlDbType.Decimal, ParameterDirection.Input, StandardPrice))

                ' Built before any database work so that every exit path, including the early
                ' returns below, hands back this same object.
                Save = New ProcResult() With {
                    .ProcName = "usp_SaveClientPrice",
                    .RootName = "ClientPrice",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' ChangeLog
                Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(isUpdate)
                ' The values prefixed CA hold the row as stored before the save. They stay Nothing
                ' for an insert, so every supplied field then compares against Nothing.
                Dim cacheItemExisting As CacheItem = Nothing
                Dim logClientID? As Integer = Nothing
                Dim ClientName As String = Nothing
                Dim CAClientPriceID? As Integer = Nothing
                Dim CAEngagementLetterID? As Integer = Nothing
                Dim CAProjectTypeID? As Integer = Nothing
                Dim CAProjectComplexityID? As Integer = Nothing
                Dim CATaxYearFrom? As Integer = Nothing
                Dim CATaxYearTo? As Integer = Nothing
                Dim CAFormQty? As Integer = Nothing
                Dim CAClientPrice? As Decimal = Nothing
                Dim CAStandardPrice? As Decimal = Nothing

                ' The existing row is read only when change logging is on, so with it off a save
                ' makes no extra Get call.
                If hasChangeLog Then
                    ' Only get data for change log comparison if DB updates enabled
                    If isUpdate Then
                        ' Get existing values
                        cacheItemExisting = RENNONOR.DataLayer.ClientPrice.Get(ClientPriceID)
                        ' If the current row cannot be read, the save is not attempted and the
                        ' read's error message is returned in Save.
                        If Not cacheItemExisting.Success Then
                            Save.Finalise(, , cacheItemExisting.ExtendedErrorMessage)
                            Return Save
                        End If
                        ' When the ID matches no row, Data is empty and the CA values stay
                        ' Nothing, so the comparison treats the update like a new record.
                        If GeneralHelpers.IsNotEmpty(cacheItemExisting.Data) Then
                            CAClientPriceID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.CLIENTPRICEID)
                            CAEngagementLetterID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.ENGAGEMENTLETTERID)
                            CAProjectTypeID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.PROJECTTYPEID)
                            CAProjectComplexityID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID)
                            CATaxYearFrom = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.TAXYEARFROM)
                            CATaxYearTo = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.TAXYEARTO)
                            CAFormQty = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.FORMQTY)
                            CAClientPrice = cacheItemExisting.Data.Rows(0).Field(Of Decimal?)(Fields.CLIENTPRICE)
                            CAStandardPrice = cacheItemExisting.Data.Rows(0).Field(Of Decimal?)(Fields.STANDARDPRICE)

                        End If
                    End If

                    ' ChangeLog comparison (log pre save)
                    changeLogHelper.Compare("ClientPriceID", ClientPriceID, CAClientPriceID)
                    ' For foreign keys the IDs are compared, and display names are fetched for
                    ' each side that has a value, so the log can show names as well as numbers.
                    ' Each lookup is a separate Get on another data layer object, which may itself
                    ' query the database.
                    changeLogHelper.Compare("Engagement Letter", EngagementLetterID, CAEngagementLetterID, If(EngagementLetterID.HasValue, RENNONOR.DataLayer.EngagementLetter.Get(EngagementLetterID).Data.SafeRows(0)?.Field(Of String)(EngagementLetter.Fields.ENGAGEMENTLETTERNAME), Nothing), If(CAEngagementLetterID.HasValue, RENNONOR.DataLayer.EngagementLetter.Get(CAEngagementLetterID).Data.SafeRows(0)?.Field(Of String)(EngagementLetter.Fields.ENGAGEMENTLETTERNAME), Nothing))
                    changeLogHelper.Compare("Project Type", ProjectTypeID, CAProjectTypeID, If(ProjectTypeID.HasValue, RENNONOR.DataLayer.ProjectType.Get(False, ProjectTypeID).Data.SafeRows(0)?.Field(Of String)(ProjectType.Fields.PROJECTTYPENAME), Nothing), If(CAProjectTypeID.HasValue, RENNONOR.DataLayer.ProjectType.Get(False, CAProjectTypeID).Data.SafeRows(0)?.Field(Of String)(ProjectType.Fields.PROJECTTYPENAME), Nothing))
                    changeLogHelper.Compare("Expected Complexity", ProjectComplexityID, CAProjectComplexityID, If(ProjectComplexityID.HasValue, RENNONOR.DataLayer.ProjectComplexity.Get(ProjectComplexityID).Data.SafeRows(0)?.Field(Of String)(ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME), Nothing), If(CAProjectComplexityID.HasValue, RENNONOR.DataLayer.ProjectComplexity.Get(CAProjectComplexityID).Data.SafeRows(0)?.Field(Of String)(ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME), Nothing))
                    changeLogHelper.Compare("Tax Year From", TaxYearFrom, CATaxYearFrom)
                    changeLogHelper.Compare("Tax Year To", TaxYearTo, CATaxYearTo)
                    changeLogHelper.Compare("Expected Form Qty", FormQty, CAFormQty)
                    changeLogHelper.Compare("Client Project Fee", ClientPrice, CAClientPrice)
                    changeLogHelper.Compare("Standard Project Fee", StandardPrice, CAStandardPrice)
                End If

                ' The save uses a fresh connection, separate from any that the lookups above
                ' opened.
                Dim dbConnection As New Connection
                Dim dbCommand As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    ' Open DB connection
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Connection failures are raised as plain exceptions so Finalise logs them
                        ' through the general catch.
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    ' Add command parameters
                    dbCommand = New SqlCommand() With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.StoredProcedure.usp_SaveClientPrice),
                        .CommandText = Save.ProcName
                    }
                    ' The same parameter list stored on the ProcResult is bound to the command, so
                    ' the output value lands on the object that ProcResult.Parameters also refers
                    ' to.
                    dbCommand.Parameters.AddRange(parameters.ToArray)

                    ' Execute command
                    dbCommand.ExecuteNonQuery()

                    ' Return selected output/return values
                    If dbCommand.Parameters("@ClientPriceID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientPriceID")
                    ' A DBNull output is turned into an exception, so a successful save always
                    ' leaves ReturnValue set. The finally block then runs cache expiry first and,
                    ' when logging is on, the save succeeded and fields changed, re-reads the
                    ' saved row by ReturnValue to get the client ID, client name and full name for
                    ' the ChangeLog record.
                    Save.ReturnValue = DirectCast(dbCommand.Parameters("@ClientPriceID").Value, Integer?)

                    ' Log time and data outcome result
                    Save.Finalise(currentProcedureName, startTicks)
                Catch ex As SqlException

                    ' Capture (and log) database errors
                    Save.Finalise(currentProcedureName, startTicks, , , ex)
                Catch ex As Exception

                    ' Capture (and log) other errors
                    Save.Finalise(currentProcedureName, startTicks, , ex)
                Finally
                    ' Expire any related cached data
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Create change log record
                    If hasChangeLog AndAlso Save.Success AndAlso changeLogHelper.HasChanges Then

                        ' Get new values and compare
                        Dim savedCacheItem = RENNONOR.DataLayer.ClientPrice.Get(Save.ReturnValue)

                        '  Get ChangeLog.ClientID (for logging)
                        logClientID = savedCacheItem.Data.SafeRows(0)?.Field(Of Integer?)(Fields.CLIENTID)

                        '  Get ClientName (for logging)
                        If logClientID.HasValue Then ClientName = RENNONOR.DataLayer.Client.Get(logClientID).Data.SafeRows(0)?.Field(Of String)(Client.Fields.CLIENTNAME)

                        ' Save ChangeLog record
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, ChangeLog.Enums.LogMode.UPDATE, ChangeLog.Enums.LogMode.INSERT), changeLogHelper.ChangeText, Save.ReturnValue, savedCacheItem.Data.SafeRows(0)?.Field(Of String)(Fields.CLIENTPRICEFULLNAME), logClientID, ClientName, Enums.DataEntryForm.ClientPriceDefinition)
                    End If

                    ' Close DB connection and dispose objects
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    ' Closing runs after the change-log work, so the save's connection stays open
                    ' while those extra reads and the log save happen.
                    dbConnection.Dispose()
                End Try
            Finally
                ' Activate hourglass end
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one client price row. When change logging is on, it first reads the row so the
        ''' deleted values can be logged. ClientID is accepted but not passed to the procedure.
        ''' </summary>
        Public Function Delete(ClientPriceID? As Integer, Optional ClientID? As Integer = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim currentProcedureName As String = Nothing
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' Save proc parameters
                parameters.Add(ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID))

                ' Created first so the early return after a failed read still gives the caller a
                ' finalised ProcResult.
                Delete = New ProcResult() With {
                    .ProcName = "usp_DeleteClientPrice",
                    .RootName = "ClientPrice",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.DELETE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' ChangeLog
                Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(, True)
                ' The values prefixed CA hold the row as it was before deletion; the helper
                ' receives only old values, because nothing remains after the delete.
                Dim cacheItemExisting As CacheItem = Nothing
                Dim logClientID? As Integer = Nothing
                Dim ClientName As String = Nothing
                Dim CAClientPriceID? As Integer = Nothing
                Dim CAEngagementLetterID? As Integer = Nothing
                Dim CAProjectTypeID? As Integer = Nothing
                Dim CAProjectComplexityID? As Integer = Nothing
                Dim CATaxYearFrom? As Integer = Nothing
                Dim CATaxYearTo? As Integer = Nothing
                Dim CAFormQty? As Integer = Nothing
                Dim CAClientPrice? As Decimal = Nothing
                Dim CAStandardPrice? As Decimal = Nothing

                ' ChangeLog comparison (log pre delete)
                If hasChangeLog Then
                    ' Only get check ChangeLog required if DB updates enabled
                    cacheItemExisting = RENNONOR.DataLayer.ClientPrice.Get(ClientPriceID)
                    ' A failed read of the row stops the delete before the procedure runs, and the
                    ' read's error message is returned.
                    If Not cacheItemExisting.Success Then
                        Delete.Finalise(, , cacheItemExisting.ExtendedErrorMessage)
                        Return Delete
                    End If

                    '  Get ChangeLog.ClientID (for logging)
                    logClientID = cacheItemExisting.Data.SafeRows(0)?.Field(Of Integer?)(Fields.CLIENTID)

                    '  Get ClientName (for logging)
                    If logClientID.HasValue Then ClientName = RENNONOR.DataLayer.Client.Get(logClientID).Data.SafeRows(0)?.Field(Of String)(Client.Fields.CLIENTNAME)

                    ' Native field and parent field comparison
                    ' Only get data for change log comparison if DB updates enabled
                    If GeneralHelpers.IsNotEmpty(cacheItemExisting.Data) Then
                        ' These reads happen only when the ID matched a row, so a missing row
                        ' produces no comparison entries and, further down, no log record.
                        CAClientPriceID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.CLIENTPRICEID)
                        CAEngagementLetterID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.ENGAGEMENTLETTERID)
                        CAProjectTypeID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.PROJECTTYPEID)
                        CAProjectComplexityID = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID)
                        CATaxYearFrom = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.TAXYEARFROM)
                        CATaxYearTo = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.TAXYEARTO)
                        CAFormQty = cacheItemExisting.Data.Rows(0).Field(Of Integer?)(Fields.FORMQTY)
                        CAClientPrice = cacheItemExisting.Data.Rows(0).Field(Of Decimal?)(Fields.CLIENTPRICE)
                        CAStandardPrice = cacheItemExisting.Data.Rows(0).Field(Of Decimal?)(Fields.STANDARDPRICE)

                        ' ChangeLog comparison (log pre save)
                        changeLogHelper.Compare("ClientPriceID", , CAClientPriceID)
                        ' For the delete, only the old side of each pair is given, with display
                        ' names looked up for the stored foreign keys.
                        changeLogHelper.Compare("Engagement Letter", , CAEngagementLetterID, , If(CAEngagementLetterID.HasValue, RENNONOR.DataLayer.EngagementLetter.Get(CAEngagementLetterID).Data.SafeRows(0)?.Field(Of String)(EngagementLetter.Fields.ENGAGEMENTLETTERNAME), Nothing))
                        changeLogHelper.Compare("Project Type", , CAProjectTypeID, , If(CAProjectTypeID.HasValue, RENNONOR.DataLayer.ProjectType.Get(False, CAProjectTypeID).Data.SafeRows(0)?.Field(Of String)(ProjectType.Fields.PROJECTTYPENAME), Nothing))
                        changeLogHelper.Compare("Expected Complexity", , CAProjectComplexityID, , If(CAProjectComplexityID.HasValue, RENNONOR.DataLayer.ProjectComplexity.Get(CAProjectComplexityID).Data.SafeRows(0)?.Field(Of String)(ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME), Nothing))
                        changeLogHelper.Compare("Tax Year From", , CATaxYearFrom)
                        changeLogHelper.Compare("Tax Year To", , CATaxYearTo)
                        changeLogHelper.Compare("Expected Form Qty", , CAFormQty)
                        changeLogHelper.Compare("Client Project Fee", , CAClientPrice)
                        changeLogHelper.Compare("Standard Project Fee", , CAStandardPrice)
                    End If
                End If

                ' Execute DB action using stored procedure
                Dim dbConnection As New Connection
                ' Start ticks are taken here, after the change-log reads, so Finalise times only
                ' the connect and the delete.
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    ' Open DB connection
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open skips the delete and is logged through the general
                        ' exception handler.
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    ' Add command parameters and execute
                    Dim dbCommand As New SqlCommand() With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.StoredProcedure.usp_DeleteClientPrice),
                        .CommandText = Delete.ProcName
                    }
                    ' ClientPriceID is the only parameter sent to usp_DeleteClientPrice.
                    dbCommand.Parameters.AddRange(parameters.ToArray)
                    ' The log entry below is written only after ExecuteNonQuery returns without
                    ' throwing, so a failed delete leaves no DELETE record.
                    dbCommand.ExecuteNonQuery()

                    ' Add CHANGELOG for table 1
                    If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(cacheItemExisting.Data) Then
                        ' The record uses the pre-delete ID and full name, because the row no
                        ' longer exists to be read again.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, ChangeLog.Enums.LogMode.DELETE, changeLogHelper.ChangeText, CAClientPriceID, cacheItemExisting.Data.Rows(0).Field(Of String)(Fields.CLIENTPRICEFULLNAME), logClientID, ClientName, Enums.DataEntryForm.ClientPriceDefinition)
                    End If

                    ' Log time and data outcome result
                    Delete.Finalise(currentProcedureName, startTicks)
                Catch ex As SqlException

                    ' Capture (and log) database errors
                    Delete.Finalise(currentProcedureName, startTicks, , , ex)
                Catch ex As Exception

                    ' Capture (and log) other errors
                    Delete.Finalise(currentProcedureName, startTicks, , ex)
                Finally
                    ' Expire any related cached data
                    CacheExpiry.ExpireDeleteRelatedCache()

                    ' Close DB connection and dispose objects
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    ' Cache expiry and disconnection run on every path after the connection
                    ' attempt, whether the delete succeeded or not.
                    dbConnection.Dispose()
                End Try
            Finally
                ' Activate hourglass end
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
