' Reads and saves one tax return's "date left US" record through two stored procedures, keeping
' recent read results in an in-memory cache. Get first drops expired cache entries and then serves
' a cached item whose TaxReturnID matches exactly. Only when none matches does it query the
' database, cap the rows, add the result to the cache and pass it through ApplyLinq for the
' caller's WebUID. Save checks the user, role and row permissions when a WebUID is given, and can
' fetch the current record through the data layer's Get to build a change log. It then runs the
' save procedure, reads the ID back, expires related caches and writes the change log entry. Both
' methods record the activity time and show the hourglass callback, and an outer Finally always
' hides it again.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_DateLeftUS
    Public Class API

#Region "Properties"

        ''' <summary>
        ''' Set once in the constructor and used by both Get and Save to open a connection for each
        ''' database call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "CacheProperties"

        ''' <summary>
        ''' Thread-safe list of cached read results for this instance. Get removes expired entries
        ''' at the start of each call and appends a new item only after a database fill succeeds.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_DateLeftUS"

#End Region
#Region "Constructors"
        ''' <summary>
        ''' Only stores the credentials. No connection is opened until Get or Save runs.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region
#Region "CacheProperties"

        ''' <summary>
        ''' True only when exactly one cached item has this id, so both zero and duplicate matches
        ''' give False. Ids come from DateTime.Now.Ticks, which Get assigns when it fetches fresh
        ''' data.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Both arguments are optional. A Nothing TaxReturnID is passed into the new CacheItem and
        ''' is also matched exactly against cached items. The fresh CacheItem built below is the
        ''' fallback result when nothing in the cache matches.
        ''' </summary>
        Public Function [Get] _
                    (Optional TaxReturnID As Integer? = Nothing _
                    , Optional WebUID As Integer? = Nothing _
                    ) As CacheItem

            'Declare Variables 
            Dim CachedItem As CacheItem = New CacheItem(TaxReturnID)
            'Set Object Properties 
            CachedItem.ProcName = "usp_GetTaxReturn_DateLeftUS"
            CachedItem.RootName = "TaxReturn_DateLeftUS"
            CachedItem.RootDisplayName = "TDO"

            'Declare state
            Dim username As String = Nothing

            'Management 
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' This outer Try has no Catch, only a Finally. The hourglass is therefore hidden on
            ' every return, including the early security returns. Exceptions thrown outside the
            ' inner Try still reach the caller.
            Try
                'Security
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on, a call without a WebUID gets back an empty finalised
                    ' item with the last flag set, and no query is made.
                    CachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return CachedItem
                End If

                If WebUID.HasValue Then
                    ' A failed user lookup ends the call, returning that lookup's extended error
                    ' message in place of data.
                    Dim uResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not uResult.Success Then
                        CachedItem.Finalise(username, Nothing, uResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return CachedItem
                    End If
                    ' Reads the first row without a count check, so a successful lookup is
                    ' expected to return at least one row. The username is only passed to
                    ' Finalise.
                    username = uResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Purges expired entries. The loop bound is fixed at the starting Count. Each
                ' TryTake removes one item, which is added back only if its expiry is still in the
                ' future. For example, with three cached items of which one has expired, two are
                ' re-added and the list shrinks to two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Scans newest expiry first, so the latest matching entry wins when several exist.
                ' In both branches an item is chosen only when ExactMatch holds between its
                ' TaxReturnID and the requested one.
                For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
                    'De-Normalise the CacheItem.
                    If item.IsMaxRows Then 'If the existing item is "maxed out", return it only if the IDs are the same.
                        If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                        CachedItem = item
                        Exit For
                    Else 'If the existing item isn't "maxed out", we can return it if the IDs match.
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            CachedItem = item
                            Exit For
                        End If
                    End If
                Next

                'Serve the data
                If CachedItem.MasterData Is Nothing Then
                    ' Reached only when no cached item matched, since the fresh CacheItem has no
                    ' MasterData yet. The ticks value becomes the id that CacheExists looks for.
                    CachedItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap are all looked up per procedure through
                    ' the same enum value.
                    CachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_DateLeftUS)
                    CachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_DateLeftUS)
                    CachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_DateLeftUS)

                    'Declare vars
                    Dim dat As New Connection
                    Dim com As SqlCommand
                    Dim ada As New SqlDataAdapter
                    Dim sdt As New DataTable 'Holds result of stored procedure
                    ' Start time in ticks, handed to every Finalise call below.
                    Dim fd As Long = DateTime.Now.Ticks

                    'Set params
                    CachedItem.Parameters = CachedItem.SQLParameters

                    ' SqlException and other exceptions go to different Finalise arguments. Either
                    ' one leaves the item unsuccessful, so it is returned below without being
                    ' cached or passed to ApplyLinq.
                    Try
                        'Open conection
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception carrying the connection's
                        ' error text, which the general Catch records.
                        If Not dat.OpenConn(_appDbCredentials.Server _
                                        , _appDbCredentials.Database _
                                        , _appDbCredentials.UserName _
                                        , _appDbCredentials.Password) Then
                            Throw New Exception(dat.ConnectionError)
                        End If

                        'Create command
                        com = New SqlCommand With {.Connection = dat.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CachedItem.QueryTimeout, .CommandText = CachedItem.ProcName}

                        'Add parameters if applicable
                        com.Parameters.AddRange(CachedItem.SQLParameters.ToArray())

                        ' The adapter runs the stored procedure when Fill is called.
                        ada.SelectCommand = com

                        'Load table
                        sdt.BeginLoadData()
                        ' Wrapping Fill in BeginLoadData and EndLoadData suspends notifications,
                        ' index upkeep and constraint checks while rows load. Constraints are
                        ' checked again at EndLoadData.
                        ada.Fill(sdt)
                        sdt.EndLoadData()

                        'Check result
                        If sdt.Rows.Count > CachedItem.MaxRows Then
                            ' Example: with MaxRows 500, a result of 620 rows is flagged and cut
                            ' to its first 500 rows, while exactly 500 rows is not flagged. The
                            ' flag later triggers the max-rows callback.
                            CachedItem.IsMaxRows = True
                            sdt = sdt.AsEnumerable.Take(CachedItem.MaxRows).CopyToDataTable
                        End If


                        'Serve data
                        CachedItem.MasterData = sdt
                        ' Only a successful fill is added to the cache, so after a failure the
                        ' next call queries the database again.
                        CacheItemList.Add(CachedItem)

                        CachedItem.Finalise(username, fd, Nothing, Nothing, Nothing, False)


                    Catch sqlx As SqlException
                        CachedItem.Finalise(username, fd, Nothing, Nothing, sqlx, False)
                    Catch x As Exception
                        CachedItem.Finalise(username, fd, Nothing, x, Nothing, False)
                    Finally
                        ' Runs whether or not the fill succeeded, closing the connection and
                        ' disposing it and the adapter.
                        If dat IsNot Nothing Then dat.CloseConn()
                        dat.Dispose()
                        ada.Dispose()
                    End Try
                    'Abort if there was an error
                    If Not CachedItem.Success Then
                        Return CachedItem
                    End If
                End If


                ' Fires for truncated items whether they came from the cache or from a fresh
                ' query.
                If CachedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CachedItem)
                'Return the data
                Return CachedItem.ApplyLinq(WebUID)
            Finally
                ' Pairs with the ShowDALHourGlass call made before the query.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region


#Region "Save"
        ''' <summary>
        ''' A Nothing TaxReturnID means an insert. The procedure hands back the ID through an
        ''' InputOutput parameter. ClientID is used only in the row-security check and is not sent
        ''' to the procedure.
        ''' </summary>
        Public Function Save _
                    (ByVal TaxReturnID As Integer? _
                    , ByVal LivedInUSYNAnswerID As Integer? _
                    , ByVal USDepartureDate As Date? _
                    , ByVal USReturnYNAnswerID As Integer? _
                    , ByVal USDepartureText As String _
                    , ByVal USReturnDate As Date? _
                    , ByVal SpouseLivedInUSYNAnswerID As Integer? _
                    , ByVal SpouseUSDepartureDate As Date? _
                    , ByVal SpouseUSReturnDate As Date? _
                    , ByVal SpouseUSReturnYNAnswerID As Integer? _
                    , ByVal WebUID As Integer? _
                    , Optional ByVal ClientID As Integer? = Nothing _
                    ) As ProcResult

            'Declare variables
            Dim params As New List(Of SqlParameter)

            'Declare state
            Dim username As String = Nothing
            ' Decides whether old values are fetched for the change log, and whether the log
            ' records action 2 (update) or 1 (insert).
            Dim IsUpdate As Boolean = TaxReturnID.HasValue
            ' The global default, which is replaced by the user's own change-log flag when a
            ' WebUID is supplied.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            'Management 
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass on every path, including the permission
            ' refusals below.
            Try
                'Populate Parameters
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                params.Add(ParameterHelper.CreateParameter("LivedInUSYNAnswerID", SqlDbType.Int, ParameterDirection.Input, LivedInUSYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("USDepartureDate", SqlDbType.[Date], ParameterDirection.Input, USDepartureDate))
                params.Add(ParameterHelper.CreateParameter("USReturnYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USReturnYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("USDepartureText", SqlDbType.VarChar, ParameterDirection.Input, USDepartureText))
                params.Add(ParameterHelper.CreateParameter("USReturnDate", SqlDbType.[Date], ParameterDirection.Input, USReturnDate))
                params.Add(ParameterHelper.CreateParameter("SpouseLivedInUSYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseLivedInUSYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("SpouseUSDepartureDate", SqlDbType.[Date], ParameterDirection.Input, SpouseUSDepartureDate))
                params.Add(ParameterHelper.CreateParameter("SpouseUSReturnDate", SqlDbType.[Date], ParameterDirection.Input, SpouseUSReturnDate))
                params.Add(ParameterHelper.CreateParameter("SpouseUSReturnYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseUSReturnYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                ' The ProcResult holds the same parameter list that is later sent to the command,
                ' so Finalise can report it.
                Dim r As New ProcResult With {.ProcName = "usp_SaveTaxReturn_DateLeftUS", .RootName = "TaxReturn_DateLeftUS", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

                'Security
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Matches Get: with row security on and no WebUID, a flagged empty result is
                    ' returned and nothing is saved.
                    r.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return r
                End If
                If WebUID.HasValue Then
                    Dim uResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not uResult.Success Then
                        r.Finalise(username, Nothing, uResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return r
                    End If
                    username = uResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLog = uResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                    ' Role check for the user's role id. A failed lookup returns its error. A
                    ' successful lookup with no rows means the role lacks full access, and the
                    ' save is refused with a message.
                    uResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, uResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not uResult.Success Then
                        r.Finalise(username, Nothing, uResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return r
                    Else
                        If GeneralHelpers.IsEmpty(uResult.Data) Then
                            r.Finalise(username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return r
                        End If
                    End If
                    ' Row-security check for the given ClientID, which may be Nothing, and WebUID.
                    ' An empty result refuses the save.
                    uResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not uResult.Success Then
                        r.Finalise(username, Nothing, uResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return r
                    Else
                        If GeneralHelpers.IsEmpty(uResult.Data) Then
                            r.Finalise(username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return r
                        End If
                    End If
                End If

                'Changelog and concurrency - Management
                RENNONOR.ShowDALHourGlass?.Invoke()
                ' The hourglass is shown only after all permission checks have passed.
                Dim cl As New ChangeLogHelper(IsUpdate, False, False)
                Dim cc As CacheItem = Nothing
                ' ParentID and ParentName are never assigned below and reach ChangeLog.Save as
                ' Nothing.
                Dim ParentID As Integer? = Nothing
                Dim ParentName As String = Nothing
                ' These old values stay Nothing for an insert, or when no current row is found.
                ' Compare then receives Nothing as the old value.
                Dim TaxReturnIDOld As Integer? = Nothing
                Dim LivedInUSYNAnswerIDOld As Integer? = Nothing
                Dim USDepartureDateOld As Date? = Nothing
                Dim USReturnYNAnswerIDOld As Integer? = Nothing
                Dim USDepartureTextOld As String = Nothing
                Dim USReturnDateOld As Date? = Nothing
                Dim SpouseLivedInUSYNAnswerIDOld As Integer? = Nothing
                Dim SpouseUSDepartureDateOld As Date? = Nothing
                Dim SpouseUSReturnDateOld As Date? = Nothing
                Dim SpouseUSReturnYNAnswerIDOld As Integer? = Nothing

                If hasChangeLog Then
                    If IsUpdate Then
                        'Get the concurrency object 
                        '- Without rowsecurity this object will typically be cached and so most of the time will not result in a trip to the database.
                        '- With rowsecurity, pass WebUID so that it returns the object only if the user has permission.
                        cc = RENNONOR.DataLayer.TaxReturn_DateLeftUS.Get(TaxReturnID, WebUID)
                        ' Failing to load the current record stops the save before the database is
                        ' touched.
                        If Not cc.Success Then
                            r.Finalise(Nothing, Nothing, cc.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return r
                        End If

                        ' Only the first row is read. When Data is empty, every old value keeps
                        ' its Nothing.
                        If GeneralHelpers.IsNotEmpty(cc.Data) Then
                            TaxReturnIDOld = cc.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            LivedInUSYNAnswerIDOld = cc.Data.Rows(0).Field(Of Integer?)(Fields.LIVEDINUSYNANSWERID)
                            USDepartureDateOld = cc.Data.Rows(0).Field(Of Date?)(Fields.USDEPARTUREDATE)
                            USReturnYNAnswerIDOld = cc.Data.Rows(0).Field(Of Integer?)(Fields.USRETURNYNANSWERID)
                            USDepartureTextOld = cc.Data.Rows(0).Field(Of String)(Fields.USDEPARTURETEXT)
                            USReturnDateOld = cc.Data.Rows(0).Field(Of Date?)(Fields.USRETURNDATE)
                            SpouseLivedInUSYNAnswerIDOld = cc.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSELIVEDINUSYNANSWERID)
                            SpouseUSDepartureDateOld = cc.Data.Rows(0).Field(Of Date?)(Fields.SPOUSEUSDEPARTUREDATE)
                            SpouseUSReturnDateOld = cc.Data.Rows(0).Field(Of Date?)(Fields.SPOUSEUSRETURNDATE)
                            SpouseUSReturnYNAnswerIDOld = cc.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEUSRETURNYNANSWERID)
                        End If
                    End If
                    'Changelog analysis
                    cl.Compare("TaxReturnID", TaxReturnID, TaxReturnIDOld, Nothing, Nothing, False)
                    ' Each yes/no id, new and old alike, is turned into its display name through
                    ' YNAnswer.Get. SafeRows together with ?. gives Nothing when no row comes
                    ' back. Among these calls, the last argument is True only for the date fields.
                    cl.Compare("Lived in US?", LivedInUSYNAnswerID, LivedInUSYNAnswerIDOld, If(LivedInUSYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, LivedInUSYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(LivedInUSYNAnswerIDOld.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, LivedInUSYNAnswerIDOld, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    cl.Compare("Date Left US", USDepartureDate, USDepartureDateOld, Nothing, Nothing, True)
                    cl.Compare("Returned to US in Tax Year?", USReturnYNAnswerID, USReturnYNAnswerIDOld, If(USReturnYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USReturnYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(USReturnYNAnswerIDOld.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USReturnYNAnswerIDOld, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    cl.Compare("Date Left US Notes", USDepartureText, USDepartureTextOld, Nothing, Nothing, False)
                    cl.Compare("Date moved back to US", USReturnDate, USReturnDateOld, Nothing, Nothing, True)
                    cl.Compare("Spouse Lived in US?", SpouseLivedInUSYNAnswerID, SpouseLivedInUSYNAnswerIDOld, If(SpouseLivedInUSYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseLivedInUSYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(SpouseLivedInUSYNAnswerIDOld.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseLivedInUSYNAnswerIDOld, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    cl.Compare("Spouse Left US Date", SpouseUSDepartureDate, SpouseUSDepartureDateOld, Nothing, Nothing, True)
                    cl.Compare("Spouse moved Back Date", SpouseUSReturnDate, SpouseUSReturnDateOld, Nothing, Nothing, True)
                    cl.Compare("Spouse Moved Back To US?", SpouseUSReturnYNAnswerID, SpouseUSReturnYNAnswerIDOld, If(SpouseUSReturnYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseUSReturnYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(SpouseUSReturnYNAnswerIDOld.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseUSReturnYNAnswerIDOld, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If
                'Perform the proc
                Dim dcc As New Connection
                Dim cm As SqlCommand
                ' Start time in ticks, passed to Finalise for the save.
                Dim fd As Long = DateTime.Now.Ticks

                Try
                    If Not dcc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dcc.ConnectionError)
                    End If

                    'Create the command object
                    cm = New SqlCommand With {.Connection = dcc.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_DateLeftUS), .CommandText = r.ProcName}
                    cm.Parameters.AddRange(params.ToArray())
                    ' Runs the save. The value of the InputOutput TaxReturnID parameter is read
                    ' back afterwards.
                    cm.ExecuteNonQuery()

                    'There may be no return value if the proc is for multiple records
                    If cm.Parameters("@TaxReturnID").Value Is System.DBNull.Value Then
                        ' A DBNull ID is raised as an error and recorded by the general Catch.
                        ' This leaves r unsuccessful, so no change log is written.
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    ' Holds the new ID after an insert, or the procedure's returned ID after an
                    ' update. The Finally block below uses it to re-read the record for the change
                    ' log.
                    r.ReturnValue = cm.Parameters("@TaxReturnID").Value

                    'Update the DBWebCacheExpiry for the associated Parent record for WCF API
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_DateLeftUS)

                    'Serve the results
                    r.Finalise(username, fd, Nothing, Nothing, Nothing, False)
                Catch sqlx As SqlException
                    ' A database error is recorded in r and returned to the caller rather than
                    ' thrown.
                    r.Finalise(username, fd, Nothing, Nothing, sqlx, False)
                Catch x As Exception
                    r.Finalise(username, fd, Nothing, x, Nothing, False)
                Finally
                    ' Related caches are expired even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' A log entry is written only when change logging is on, the save succeeded
                    ' and Compare found changes. The record is re-read by its returned ID to
                    ' supply the full-name text stored with the entry.
                    If hasChangeLog AndAlso r.Success AndAlso cl.HasChanges Then
                        Dim cci As CacheItem = RENNONOR.DataLayer.TaxReturn_DateLeftUS.Get(r.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), cl.ChangeText, r.ReturnValue, GeneralHelpers.SafeRows(cci.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ParentID, ParentName, Constants.Enums.DBChangeLogKey.TaxReturn_DateLeftUS, WebUID, Nothing, Nothing)
                    End If
                    ' Closes and disposes the connection after the change log step, whether or not
                    ' the save succeeded.
                    If dcc IsNot Nothing Then dcc.CloseConn()
                    dcc.Dispose()
                End Try

                'Return the data
                Return r
            Finally
                ' Pairs with the ShowDALHourGlass call made before the change log step. Refusal
                ' paths reach this line without ever showing it.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region


    End Class
End Namespace
