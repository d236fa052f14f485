' Reads and saves TaxReturn_NonUSEmployerPension data through stored procedures, keeping an
' in-memory list of query results that each instance owns. Get first drops expired entries and
' looks for a cached result with the same TaxReturnID. Only on a miss does it run the query,
' truncate the result to the configured row limit and cache it; every successful result then
' passes through ApplyLinq for per-user filtering. Save runs the user, role and row security
' checks, reads the current row through Get when a change log is needed, and runs the save
' procedure. After the save, it expires related cache and writes the change log. Both methods hide
' the hourglass in an outer Finally, so it runs on every return path.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSEmployerPension
    Public Class API

#Region " Cache "
        ''' <summary>
        ''' Used to open the connection in both Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' BlockingCollection is used here as a thread-safe bag. The expiry pass in Get removes
        ''' entries by taking each one and adding back only those still valid.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String
#End Region

#Region " Cache Exists "
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region " Constructors "
        Public Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()
            ' A BlockingCollection created without a backing store uses a ConcurrentQueue, so
            ' taking items and adding them back keeps their order.
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "TaxReturn_NonUSEmployerPension"
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Get "
        Public Function [Get](
                    Optional TaxReturnID As Integer? = Nothing,
                    Optional WebUID As Integer? = Nothing) As CacheItem

            ' A fresh item whose MasterData is Nothing. It is replaced if a matching cached item
            ' is found, and the Nothing MasterData is later used as the cache-miss marker.
            Dim item As New CacheItem(TaxReturnID)

            item.ProcName = "usp_GetTaxReturn_NonUSEmployerPension"
            item.RootName = "TaxReturn_NonUSEmployerPension"
            item.RootDisplayName = "TDO"

            Dim RowAccessUser As String = Nothing

            RENNONOR.LastActivityDateTime = Now
            Try

#Region " Row Security Check "
                ' With row security on, a call without a WebUID returns without querying or
                ' filtering.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    item.Finalise(, , , , , True)
                    Return item
                End If
#End Region

#Region " Row Security Prep "
                If WebUID.HasValue Then
                    Dim RowSecurityUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not RowSecurityUserResult.Success Then
                        item.Finalise(RowAccessUser, , RowSecurityUserResult.ExtendedErrorMessage)
                        Return item
                    End If
                    ' The composite user name is passed to every later Finalise call in this
                    ' method.
                    RowAccessUser = RowSecurityUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
#End Region

#Region " Cache Expiry "
                ' VB evaluates the loop bound once, so each entry present at the start is taken
                ' exactly once. For example, with three entries, one of them expired, the loop
                ' takes three times and adds back two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
#End Region

#Region " Existing Cache Check "
                ' Newest expiry first, so the freshest matching entry wins.
                For Each existingCacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    If existingCacheItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(existingCacheItem.TaxReturnID, TaxReturnID) Then
                            item = existingCacheItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(existingCacheItem.TaxReturnID, TaxReturnID) Then
                            item = existingCacheItem
                            Exit For
                        End If
                    End If
                Next
#End Region

#Region " Code for Non Cache Proc "
                ' Cache miss: load from the database.
                If item.MasterData Is Nothing Then

                    ' The tick count at load time becomes the cache item's id.
                    item.CacheItemID = Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmployerPension)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmployerPension)
                    ' The row limit, query timeout and cache expiry all come from per-procedure
                    ' settings, not from constants here.
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmployerPension)

#Region " Proc Call "
                    Dim dbConnection As New Connection

                    'ADO
                    Dim cmd As SqlClient.SqlCommand
                    Dim sda As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    'Get Timings
                    Dim StartingTicks As Long = Now.Ticks

                    'Set the sql parameters
                    item.Parameters = item.SQLParameters

                    Try

                        'Show the hour glass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open the Database Connection
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        'Set up the command object for the datareader
                        cmd = New SqlClient.SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                        }

                        'Add parameters to the command object.
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                        'Setup a DataAdapter
                        sda.SelectCommand = cmd

                        'Load the DataTable
                        dt.BeginLoadData()
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraint checks while Fill loads the rows.
                        sda.Fill(dt)
                        dt.EndLoadData()

                        'SET IS MAX ROWS AND CHECK MAXROWS threshold
                        Dim RowCount = dt.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. If MaxRows is Nothing, the nullable
                        ' comparison yields Nothing, which If treats as False, so nothing is cut.
                        If RowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            ' MaxRows.Value is safe here because the comparison above can only be
                            ' True when MaxRows has a value.
                            dt = (From row In dt Take item.MaxRows.Value).CopyToDataTable
                        End If

                        'Add the MasterData
                        item.MasterData = dt

                        'Add the item to the cache
                        CacheItemList.Add(item)

                        'We have succeeded
                        item.Finalise(RowAccessUser, StartingTicks)

                    Catch ex As SqlClient.SqlException
                        ' SqlException is passed in the fifth Finalise slot and other exceptions
                        ' in the fourth. Because CacheItemList.Add follows Fill, a failed load is
                        ' not cached.
                        item.Finalise(RowAccessUser, StartingTicks, , , ex)
                    Catch ex As Exception
                        item.Finalise(RowAccessUser, StartingTicks, , ex)
                    Finally
                        If dbConnection IsNot Nothing Then
                            ' The finally block closes the connection and disposes the connection
                            ' and adapter whether the load succeeded or failed.
                            dbConnection.CloseConn()
                        End If
                        dbConnection.Dispose()
                        sda.Dispose()
                    End Try

                    'if error return
                    If Not item.Success Then
                        ' Failed loads return before ApplyLinq, so the caller gets the error
                        ' result directly.
                        Return item
                    End If
#End Region

                End If
#End Region

#Region " Code for Both Cache and Non Cache Proc "
                ' The truncation handler runs for both cache hits and fresh loads, because
                ' IsMaxRows is stored on the cached item.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                ' Callers always receive a new item with new tables, never the cached item itself.
                Return item.ApplyLinq(WebUID)
#End Region

            Finally
                ' Runs on every return path, including the early security returns taken before the
                ' hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region " Save "
        ''' <summary>
        ''' Saves the row and returns a ProcResult whose ReturnValue is the TaxReturnID the
        ''' procedure gives back. The call is treated as an update when a TaxReturnID is passed and
        ''' as an insert otherwise.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?,
                             NonUSEmployerPensionYNAnswerID As Integer?,
                             NonUSEmployerPensionContributionTypeID As Integer?,
                             NonUSEmployerPensionNotes As String,
                             WebUID As Integer?,
                             Optional ClientID As Integer? = Nothing) As ProcResult

            'Base Properties
            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Dim RowAccessUser As String = Nothing
            ' Decides whether the old row is read for the change log and whether change action 2
            ' or 1 is logged.
            Dim IsUpdate As Boolean = (TaxReturnID.HasValue)

            'Change Log Assignments
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Now
            Try

#Region " Parameter Setup "
                ' InputOutput, so the procedure's TaxReturnID can be read back after
                ' ExecuteNonQuery.
                Parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                Parameters.Add(ParameterHelper.CreateParameter("NonUSEmployerPensionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSEmployerPensionYNAnswerID))
                Parameters.Add(ParameterHelper.CreateParameter("NonUSEmployerPensionContributionTypeID", SqlDbType.Int, ParameterDirection.Input, NonUSEmployerPensionContributionTypeID))
                Parameters.Add(ParameterHelper.CreateParameter("NonUSEmployerPensionNotes", SqlDbType.VarChar, ParameterDirection.Input, NonUSEmployerPensionNotes))
                Parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
#End Region

#Region " Result Setup "
                Dim saveResult As New ProcResult
                saveResult.ProcName = "usp_SaveTaxReturn_NonUSEmployerPension"
                saveResult.RootName = "TaxReturn_NonUSEmployerPension"
                saveResult.Parameters = Parameters
                saveResult.ProcType = Constants.Enums.ProcType.SAVE
#End Region

#Region " Row Access Checks "
                'Row Security Check
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on, a save without a WebUID returns without touching the
                    ' database.
                    saveResult.Finalise(, , , , , True)
                    Return saveResult
                End If

                'User Level Security
                If WebUID.HasValue Then
                    'cache row
                    Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not userResult.Success Then
                        saveResult.Finalise(RowAccessUser, , userResult.ExtendedErrorMessage)
                        Return saveResult
                    End If

                    'cache row
                    RowAccessUser = userResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The user's own change log setting replaces the global HasChangeLog value.
                    HasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'call role security for full access
                    userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

                    ' An empty result means the user's role lacks full access, and the save is
                    ' refused.
                    If Not userResult.Success Then
                        saveResult.Finalise(RowAccessUser, , userResult.ExtendedErrorMessage)
                        Return saveResult
                    ElseIf GeneralHelpers.IsEmpty(userResult.Data) Then
                        saveResult.Finalise(RowAccessUser, , "The current user does not have role security permission to edit this data")
                        Return saveResult
                    End If

                    'Test that the user has row security access to the Client Item
                    userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)

                    ' Checks the user's access to the given ClientID. When no ClientID is passed,
                    ' Nothing is sent to this check.
                    If Not userResult.Success Then
                        saveResult.Finalise(RowAccessUser, , userResult.ExtendedErrorMessage)
                        Return saveResult
                    ElseIf GeneralHelpers.IsEmpty(userResult.Data) Then
                        saveResult.Finalise(RowAccessUser, , "The current user does not have row security permission to edit this data")
                        Return saveResult
                    End If

                End If
#End Region

                'Show the hour glass
                RENNONOR.ShowDALHourGlass?.Invoke()

#Region " ChangeLog and Save Setup "
                'CHANGELOG CODE
                Dim cl = New ChangeLogHelper(IsUpdate)
                Dim coRow As CacheItem = Nothing
                Dim coRowNonUSEmployerPensionYNAnswerID As Integer? = Nothing
                Dim coRowNonUSEmployerPensionContributionTypeID As Integer? = Nothing
                Dim coRowNonUSEmployerPensionNotes As String = Nothing
                ' For an insert these stay Nothing, so every supplied value is compared against
                ' Nothing.
                Dim coRowTaxReturnID As Integer? = Nothing

                'New Change Log
                If HasChangeLog Then

                    'Existing Row
                    If IsUpdate Then
                        ' Reads the current row through this class's Get with the same WebUID, so
                        ' the result may come from the cache and is row-security filtered.
                        coRow = RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.Get(TaxReturnID, WebUID)
                        If Not coRow.Success Then
                            saveResult.Finalise(, , coRow.ExtendedErrorMessage)
                            Return saveResult
                        End If

                        'cache values before
                        If GeneralHelpers.IsNotEmpty(coRow.Data) Then
                            coRowTaxReturnID = coRow.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_NonUSEmployerPension.Fields.TAXRETURNID)
                            coRowNonUSEmployerPensionYNAnswerID = coRow.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONYNANSWERID)
                            coRowNonUSEmployerPensionContributionTypeID = coRow.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID)
                            coRowNonUSEmployerPensionNotes = coRow.Data.Rows(0).Field(Of String)(Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONNOTES)
                        End If
                    End If
                    cl.Compare("TaxReturnID", TaxReturnID, coRowTaxReturnID)
                    ' Each id comparison also gets display names for the new and old values.
                    ' SafeRows followed by ?. gives Nothing when the lookup returns no row.
                    cl.Compare("Non-US Employer Retirement/Pension?", NonUSEmployerPensionYNAnswerID, coRowNonUSEmployerPensionYNAnswerID,
                               If(NonUSEmployerPensionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSEmployerPensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing),
                               If(coRowNonUSEmployerPensionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, coRowNonUSEmployerPensionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
                    cl.Compare("Non-US Employer Pension Type", NonUSEmployerPensionContributionTypeID, coRowNonUSEmployerPensionContributionTypeID,
                               If(NonUSEmployerPensionContributionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionContributionType.Get(NonUSEmployerPensionContributionTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), Nothing),
                               If(coRowNonUSEmployerPensionContributionTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.PensionContributionType.Get(coRowNonUSEmployerPensionContributionTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), Nothing))
                    ' Notes are compared as plain text, with no lookup.
                    cl.Compare("Non-US Employer Pension Notes", NonUSEmployerPensionNotes, coRowNonUSEmployerPensionNotes)
                End If
#End Region

#Region " ADO "
                Dim dbConnection As New Connection
                Dim command As SqlClient.SqlCommand
                Dim StartingTicks As Long = Now.Ticks

                Try
                    'Open the Database Connection
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    'Set up the command object
                    command = New SqlClient.SqlCommand With {
                    .Connection = dbConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSEmployerPension),
                    .CommandText = saveResult.ProcName
                    }

                    'Add parameters to the command object
                    command.Parameters.AddRange(Parameters.ToArray)

                    'Execute the command
                    command.ExecuteNonQuery()
                    ' A DBNull output is turned into an exception, which the Catch below records
                    ' through Finalise.
                    If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        saveResult.ReturnValue = CType(command.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    'Update Cache Expiry if not Web App
                    If Not RENNONOR.IsWeb Then
                        ' Desktop callers also record a cache-expiry entry for this procedure.
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSEmployerPension)
                    End If

                    'We have succeeded
                    saveResult.Finalise(RowAccessUser, StartingTicks)

                Catch ex As SqlClient.SqlException
                    saveResult.Finalise(RowAccessUser, StartingTicks, , , ex)
                Catch ex As Exception
                    saveResult.Finalise(RowAccessUser, StartingTicks, , ex)
                Finally
                    ' Runs whether the save succeeded or failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The change log is written only after a successful save that has changes. It
                    ' re-reads the saved row to get TAXRETURNFULLNAME as the log label, logging
                    ' action 2 for an update and 1 for an insert.
                    If HasChangeLog AndAlso saveResult.Success AndAlso cl.HasChanges Then
                        Dim coRowCur As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.Get(saveResult.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(, If(IsUpdate, 2, 1), cl.ChangeText, saveResult.ReturnValue, GeneralHelpers.SafeRows(coRowCur.Data, 0)?.Field(Of String)(Silos.TaxReturn_NonUSEmployerPension.Fields.TAXRETURNFULLNAME), , , Constants.Enums.DBChangeLogKey.TaxReturn_NonUSEmployerPension, WebUID, , )
                    End If

                    If dbConnection IsNot Nothing Then
                        ' Closes and disposes the connection after the change log work, on both
                        ' success and failure.
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                End Try
#End Region

                Return saveResult
            Finally
                ' Hides the hourglass on every exit, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class

End Namespace
