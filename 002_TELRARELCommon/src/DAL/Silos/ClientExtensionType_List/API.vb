' Serves client extension type lists from the stored procedure usp_GetClientExtensionType_List,
' reusing earlier results that can answer a new request. Get first drops expired entries from the
' per-instance cache, then looks for a cached item whose filters cover the request. If none is
' found, it runs the procedure, caps the rows at a configured maximum and adds the result to the
' cache. Whichever way the data arrives, CacheItem.ApplyLinq returns a new item narrowed to the
' requested filters. The hourglass and max-rows hooks on RENNONOR are raised along the way.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ClientExtensionType_List
    Public Class API
        ''' <summary>
        ''' Used only when Get must go to the database, and never on a cache hit.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by every Get call on this API instance. It is a concurrent collection, so
        ''' pruning by take-and-re-add and new additions can run alongside other readers.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientExtensionType_List"

        ''' <summary>
        ''' True only when exactly one cached item carries this id; a missing id and a duplicated id
        ''' both give False. Ids are the tick count taken when an item was loaded.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                Dim results = From item In CacheItemList Where item.CacheItemID = id
                Return results.Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each argument left as Nothing means "no filter on that column". The result is always a
        ''' new CacheItem, never the cached instance itself, except when loading fails and the
        ''' unfiltered item is returned with its error.
        ''' </summary>
        Public Function [Get](
            Optional ExtensionStatusID As Integer? = Nothing,
            Optional ExtensionTypeID As Integer? = Nothing,
            Optional TaxAuthorityID As Integer? = Nothing,
            Optional TaxYear As Integer? = Nothing,
            Optional AdminUID As Integer? = Nothing,
            Optional TaxContactUID As Integer? = Nothing,
            Optional ClientID As Integer? = Nothing
        ) As CacheItem
            ' Starts as the candidate to load; it is replaced below if a cached item can answer
            ' the request.
            Dim item As New CacheItem(ExtensionStatusID, ExtensionTypeID, TaxAuthorityID, TaxYear, AdminUID, TaxContactUID, ClientID)
            item.ProcName = "usp_GetClientExtensionType_List"
            item.RootName = "ClientExtensionType_List"
            item.RootDisplayName = "ClientExtensionType_List"

            Dim signInURL As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Count is read once, so each item present at the start is taken once and put back
                ' only if its expiry is still ahead. For example, with 3 items where 1 has
                ' expired, the loop takes 3 and re-adds 2, and the expired one is dropped.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Items with the latest expiry are tried first, so the newest usable result wins
                ' when several match.
                For Each cached In CacheItemList.OrderByDescending(Function(d) d.ExpiryDateTime)
                    ' A truncated result is missing rows, so it can only answer a request with
                    ' exactly the same seven filters; narrowing it further could hide rows that
                    ' were never loaded.
                    If cached.IsMaxRows Then
                        If (Not GeneralHelpers.ExactMatch(cached.ExtensionStatusID, ExtensionStatusID) OrElse
                        Not GeneralHelpers.ExactMatch(cached.ExtensionTypeID, ExtensionTypeID) OrElse
                        Not GeneralHelpers.ExactMatch(cached.TaxAuthorityID, TaxAuthorityID) OrElse
                        Not GeneralHelpers.ExactMatch(cached.TaxYear, TaxYear) OrElse
                        Not GeneralHelpers.ExactMatch(cached.AdminUID, AdminUID) OrElse
                        Not GeneralHelpers.ExactMatch(cached.TaxContactUID, TaxContactUID) OrElse
                        Not GeneralHelpers.ExactMatch(cached.ClientID, ClientID)) Then
                            Continue For
                        End If
                        item = cached
                        Exit For
                    End If

                    ' A complete result answers a request when each of its own filters is either
                    ' unset (its rows cover all values) or equal to the requested one. Example:
                    ' cached with ClientID 7 and nothing else; a request for ClientID 7 and
                    ' ExtensionTypeID 3 matches and is narrowed later by ApplyLinq, while a
                    ' request for ClientID 8 does not match.
                    If Not cached.ExtensionStatusID.HasValue OrElse
                    GeneralHelpers.ExactMatch(cached.ExtensionStatusID, ExtensionStatusID) Then
                        If Not cached.ExtensionTypeID.HasValue OrElse
                        GeneralHelpers.ExactMatch(cached.ExtensionTypeID, ExtensionTypeID) Then
                            If Not cached.TaxAuthorityID.HasValue OrElse
                            GeneralHelpers.ExactMatch(cached.TaxAuthorityID, TaxAuthorityID) Then
                                If Not cached.TaxYear.HasValue OrElse
                                GeneralHelpers.ExactMatch(cached.TaxYear, TaxYear) Then
                                    If Not cached.AdminUID.HasValue OrElse
                                    GeneralHelpers.ExactMatch(cached.AdminUID, AdminUID) Then
                                        If Not cached.TaxContactUID.HasValue OrElse
                                        GeneralHelpers.ExactMatch(cached.TaxContactUID, TaxContactUID) Then
                                            If Not cached.ClientID.HasValue OrElse
                                            GeneralHelpers.ExactMatch(cached.ClientID, ClientID) Then
                                                item = cached
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' A matched cached item already has data, so only an unmatched request reaches the
                ' database.
                If item.MasterData Is Nothing Then
                    ' The load time in ticks becomes the id that CacheExists looks up.
                    item.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row cap all come from settings kept for this
                    ' procedure.
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientExtensionType_List)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientExtensionType_List)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientExtensionType_List)

                    Dim conn As New DAL.Framework.Connection
                    Dim comm As SqlClient.SqlCommand
                    Dim adapt As New SqlClient.SqlDataAdapter
                    Dim resultTable As New DataTable
                    Dim startTime As Int64 = DateTime.Now.Ticks

                    ' Keeps a record of the parameters on the item; the command below gets its own
                    ' fresh list, because a parameter object can belong to only one command.
                    item.Parameters = item.SQLParameters

                    Try
                        'show hour glass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying the connection's
                        ' error text, so it reaches Finalise through the general catch below.
                        If Not conn.OpenConn(_appDbCredentials.Server,
                            _appDbCredentials.Database,
                            _appDbCredentials.UserName,
                            _appDbCredentials.Password
                        ) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        comm = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        comm.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapt.SelectCommand = comm

                        ' Suspends notifications, index upkeep and constraint checks while the
                        ' adapter fills the table, then restores them.
                        resultTable.BeginLoadData()
                        adapt.Fill(resultTable)
                        resultTable.EndLoadData()

                        ' Example: MaxRows 500 and 620 rows returned, so IsMaxRows becomes True
                        ' and only the first 500 rows are kept. Exactly 500 rows is not flagged.
                        If resultTable.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        item.MasterData = resultTable
                        ' Only a successful load is added to the cache; the catch paths below
                        ' never add the item.
                        CacheItemList.Add(item)
                        item.Finalise(signInURL, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' Finalise receives SQL errors and other errors in separate arguments.
                        item.Finalise(signInURL, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(signInURL, startTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released before the result is checked.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapt.Dispose()
                    End Try

                    ' On failure, the unfiltered item is returned with its outcome, and the
                    ' max-rows hook and filtering are skipped.
                    If Not item.Success Then Return item
                End If

                ' Raised for truncated results whether they came from the database or from the
                ' cache.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                Return item.ApplyLinq(ExtensionStatusID, ExtensionTypeID, TaxAuthorityID, TaxYear, AdminUID, TaxContactUID, ClientID)
            Finally
                ' Hides the hourglass on every exit path, including cache hits and early returns
                ' where it was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Seven nullable filters, one per procedure parameter; Nothing means that column is not
    ''' filtered.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Parameters"
        Public Property ExtensionStatusID As Integer?
        Public Property ExtensionTypeID As Integer?
        Public Property TaxAuthorityID As Integer?
        Public Property TaxYear As Integer?
        Public Property AdminUID As Integer?
        Public Property TaxContactUID As Integer?
        Public Property ClientID As Integer?

        ''' <summary>
        ''' Always yields seven Int input parameters, in a fixed order, named as the properties, in
        ''' a new list on each read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("ExtensionStatusID", SqlDbType.Int, ParameterDirection.Input, ExtensionStatusID),
                    Helpers.ParameterHelper.CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ExtensionTypeID),
                    Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID),
                    Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear),
                    Helpers.ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, AdminUID),
                    Helpers.ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID),
                    Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list over the same seven parameter objects, so it is never empty and the
        ''' filtering branch in ApplyLinq always runs.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim tmp As New List(Of SqlClient.SqlParameter)
                tmp.AddRange(SQLParameters)
                Return tmp
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(
            ByVal ExtensionStatusID As Integer?,
            ByVal ExtensionTypeID As Integer?,
            ByVal TaxAuthorityID As Integer?,
            ByVal TaxYear As Integer?,
            ByVal AdminUID As Integer?,
            ByVal TaxContactUID As Integer?,
            ByVal ClientID As Integer?
        )
            Me.ExtensionStatusID = ExtensionStatusID
            Me.ExtensionTypeID = ExtensionTypeID
            Me.TaxAuthorityID = TaxAuthorityID
            Me.TaxYear = TaxYear
            Me.AdminUID = AdminUID
            Me.TaxContactUID = TaxContactUID
            Me.ClientID = ClientID
        End Sub

#End Region

        ''' <summary>
        ''' Builds a new item from this one's data, narrowed to the given filters; this item and its
        ''' table are left unchanged.
        ''' </summary>
        Public Function ApplyLinq(
            ByVal ExtensionStatusID As Integer?,
            ByVal ExtensionTypeID As Integer?,
            ByVal TaxAuthorityID As Integer?,
            ByVal TaxYear As Integer?,
            ByVal AdminUID As Integer?,
            ByVal TaxContactUID As Integer?,
            ByVal ClientID As Integer?
        ) As CacheItem
            ' The constructor arguments taken from Me are overwritten at once by the initializer,
            ' so the result carries the requested filters plus this item's id, expiry, procedure
            ' and max-rows details. MasterData is set separately below.
            Dim current As New CacheItem(Me.ExtensionStatusID, Me.ExtensionTypeID, Me.TaxAuthorityID, Me.TaxYear, Me.AdminUID, Me.TaxContactUID, Me.ClientID) With {
                .ExtensionStatusID = ExtensionStatusID,
                .ExtensionTypeID = ExtensionTypeID,
                .TaxAuthorityID = TaxAuthorityID,
                .TaxYear = TaxYear,
                .AdminUID = AdminUID,
                .TaxContactUID = TaxContactUID,
                .ClientID = ClientID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filtered As IEnumerable(Of DataRow)

                Try
                    ' A filter with a value keeps only rows whose column equals it; a filter left
                    ' as Nothing lets every row through. Example: data loaded for ClientID 7,
                    ' asked for ClientID 7 and ExtensionTypeID 3, keeps only the rows with
                    ' EXTENSIONTYPEID 3.
                    filtered = From row In MasterData
                               Where
                                   (If(current.ExtensionStatusID.HasValue, If(current.ExtensionStatusID Is Nothing, False, row.Field(Of Integer?)(Fields.EXTENSIONSTATUSID) = current.ExtensionStatusID), True)) AndAlso
                                   (If(current.ExtensionTypeID.HasValue, If(current.ExtensionTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.EXTENSIONTYPEID) = current.ExtensionTypeID), True)) AndAlso
                                   (If(current.TaxAuthorityID.HasValue, If(current.TaxAuthorityID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = current.TaxAuthorityID), True)) AndAlso
                                   (If(current.TaxYear.HasValue, If(current.TaxYear Is Nothing, False, row.Field(Of Integer?)(Fields.TAXYEAR) = current.TaxYear), True)) AndAlso
                                   (If(current.AdminUID.HasValue, If(current.AdminUID Is Nothing, False, row.Field(Of Integer?)(Fields.ADMINUID) = current.AdminUID), True)) AndAlso
                                   (If(current.TaxContactUID.HasValue, If(current.TaxContactUID Is Nothing, False, row.Field(Of Integer?)(Fields.TAXCONTACTUID) = current.TaxContactUID), True)) AndAlso
                                   (If(current.ClientID.HasValue, If(current.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = current.ClientID), True))
                               Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ClientExtensionType_List", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone
                ' supplies a table with the same columns and no rows.
                If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
                    current.MasterData = filtered.CopyToDataTable
                Else
                    current.MasterData = MasterData.Clone
                End If
            Else
                ' Copy gives the caller its own table with the same columns and rows, so later
                ' edits do not reach the cached data.
                current.MasterData = MasterData.Copy
            End If

            Return current
        End Function
    End Class

End Namespace
