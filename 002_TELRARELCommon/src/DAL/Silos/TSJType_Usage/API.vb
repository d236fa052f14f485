' Fetches TSJType_Usage rows from a stored procedure and keeps them in a per-instance, in-memory
' cache keyed by TaxReturnID and IsNotTaxPayer. A call to API.Get checks row security and the
' caller's database user first. It then drops expired cache entries and looks for a reusable
' entry; on a miss it runs the procedure, caps the rows at MaxRows and caches the result. The
' result always goes out through CacheItem.ApplyLinq, which copies the rows, filters them by the
' caller's permitted client IDs and the IsNotTaxPayer flag, and returns a new item. The caller
' never receives the cached table itself.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.ClientWebValidation
Imports TELRAREL.Common.BO
Imports Microsoft.Data.SqlClient
Imports System.Data
Namespace DAL.Silos.TSJType_Usage
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe bag of cached results shared by every call on this API instance; the expiry
        ''' sweep in Get takes items out and puts the live ones back.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TSJType_Usage"


        ''' <summary>
        ''' True only when exactly one cached item carries this id; ids are the tick count taken
        ''' when the item was loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly queried result, filtered for the caller; failures come back
        ''' as an unsuccessful CacheItem via Finalise rather than as an exception, except errors
        ''' thrown by ApplyLinq.
        ''' </summary>
        Public Function [Get]( _
            Optional ByVal TaxReturnID As System.Nullable(Of System.Int32) = Nothing, _
            Optional ByVal IsNotTaxPayer As System.Boolean = 0, _
            Optional ByVal WebUID As System.Nullable(Of System.Int32) = Nothing _
        ) As CacheItem

            Dim currentItem As New CacheItem(TaxReturnID, IsNotTaxPayer)
            currentItem.ProcName = "usp_GetTSJType_Usage"
            currentItem.RootName = "TSJType_Usage"
            currentItem.RootDisplayName = "TSJType_Usage"


            Dim compositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now()
            Try

                'check row security
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' When row security is on, a call without WebUID ends here without querying
                    ' and returns an item with no MasterData.
                    currentItem.Finalise(, , , , , True)
                    Return currentItem
                End If

                'Check user permissions
                'dont return anything if not permitted to read data from this procedure
                If WebUID.HasValue Then
                    ' A failed user lookup ends the call, carrying the lookup's extended error
                    ' message on the returned item.
                    Dim DBUserItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUserItem.Success Then
                        currentItem.Finalise(compositeUsername, , DBUserItem.ExtendedErrorMessage, , , False)
                        Return currentItem
                    End If
                    ' The first row's composite username is passed to every later Finalise call so
                    ' the result is tagged with the caller.
                    compositeUsername = DBUserItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'remove expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Count is read once, so each item present at the start is taken once and
                    ' re-added only if it expires after now; for example, 3 cached items with 1
                    ' expired leave 2.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'find item if it exists in the list
                For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                    ' A truncated entry lacks rows beyond MaxRows, so it is reused only when both
                    ' parameters match exactly.
                    If item.IsMaxRows Then
                        If ExactMatch(item.TaxReturnID, TaxReturnID) _
                            AndAlso ExactMatch(item.IsNotTaxPayer, IsNotTaxPayer) Then
                            currentItem = item
                            Exit For
                        End If
                    ElseIf ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        ' An untruncated entry loaded with IsNotTaxPayer False holds every row,
                        ' and ApplyLinq can narrow it to either flag. An entry loaded with True is
                        ' reused only for a True request. Example: cached (TaxReturnID 5, False)
                        ' serves a request for (5, True); cached (5, True) does not serve (5,
                        ' False).
                        If Not item.IsNotTaxPayer OrElse item.IsNotTaxPayer = IsNotTaxPayer Then
                            currentItem = item
                            Exit For
                        End If

                    End If
                Next


                'add to list if not found cache for it
                If currentItem.MasterData Is Nothing Then

                    ' The load time in ticks becomes the id used by CacheExists.
                    currentItem.CacheItemID = Date.Now.Ticks
                    currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTSJType_Usage)
                    currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTSJType_Usage)
                    ' Timeout, expiry and row cap are looked up per stored procedure before the
                    ' query runs.
                    currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTSJType_Usage)


                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter

                    Dim ds As New DataTable
                    Dim timeProcess As Long = Date.Now.Ticks

                    ' copy client parameters
                    currentItem.Parameters = currentItem.SQLParameters
                    Try
                        If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                            ' The hourglass shown here is hidden by the outer Finally, so it is
                            ' cleared on every exit path.
                            RENNONOR.ShowDALHourGlass.Invoke()
                        End If
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = currentItem.QueryTimeout,
                            .CommandText = currentItem.ProcName}
                        cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray())

                        sqlAdaptor.SelectCommand = cmd
                        ds.BeginLoadData()
                        sqlAdaptor.Fill(ds)
                        ds.EndLoadData()

                        Dim rowCount = ds.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, only the first 500 are kept and
                        ' the item is flagged IsMaxRows, which restricts later reuse to exact
                        ' matches.
                        If rowCount > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            ds = ds.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()
                        End If

                        currentItem.MasterData = ds
                        ' The item is cached only after Fill succeeds; an exception skips this
                        ' line, so a failed query never enters the cache.
                        Me.CacheItemList.Add(currentItem)
                        currentItem.Finalise(compositeUsername, timeProcess)
                    Catch sqlEx As SqlException
                        currentItem.Finalise(compositeUsername, timeProcess, , , sqlEx)
                    Catch ex As System.Exception
                        currentItem.Finalise(compositeUsername, timeProcess, , ex)
                    Finally
                        ' Runs whether the query succeeded or threw, releasing the connection and
                        ' adapter.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdaptor.Dispose()
                    End Try

                    'return error if query failed
                    If Not currentItem.Success Then
                        Return currentItem
                    End If
                End If

                ' The max-rows handler is invoked for cache hits as well as new loads, every time
                ' a truncated result is served.
                If currentItem.IsMaxRows Then
                    If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then RENNONOR.HandleDALIsMaxRows.Invoke(currentItem)
                End If

                ' Filtering works on a copy, so later calls still see the full cached rows.
                Return currentItem.ApplyLinq(IsNotTaxPayer, WebUID)

            Finally
                ' Runs on every exit from Get, including the early returns for row security and
                ' user lookup.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try


        End Function

    End Class
    Public Class CacheExpiry


    End Class
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Together with IsNotTaxPayer, this is the cache key and the stored procedure input.
        ''' </summary>
        Public Property TaxReturnID As System.Nullable(Of System.Int32)
        Public Property IsNotTaxPayer As System.Boolean


        ''' <summary>
        ''' Each read builds a new two-entry list from the current property values.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim rVal As New List(Of SqlParameter) From
                {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                ParameterHelper.CreateParameter("IsNotTaxPayer", SqlDbType.Bit, ParameterDirection.Input, IsNotTaxPayer)}
                Return rVal
            End Get
        End Property

        ''' <summary>
        ''' Holds the same two parameters as SQLParameters, in a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim rVal As New List(Of SqlParameter)
                rVal.AddRange(SQLParameters)
                Return rVal
            End Get
        End Property

        Sub New()
            MyBase.New
        End Sub

        Sub New(
                ByVal TaxReturnID As System.Nullable(Of System.Int32),
                ByVal IsNotTaxPayer As System.Boolean
            )
            MyBase.New
            Me.TaxReturnID = TaxReturnID
            Me.IsNotTaxPayer = IsNotTaxPayer
        End Sub

        ''' <summary>
        ''' Builds a new item carrying this item's metadata and a filtered copy of its rows. The
        ''' cached item is left unchanged.
        ''' </summary>
        Public Function ApplyLinq(
            ByVal IsNotTaxPayer As System.Boolean,
            ByVal WebUID As System.Nullable(Of Int32)
        ) As CacheItem

            Dim newItem As New CacheItem(Me.TaxReturnID, Me.IsNotTaxPayer)
            ' The requested flag replaces the cached one, so an entry loaded with False can serve
            ' a True request by filtering.
            newItem.IsNotTaxPayer = IsNotTaxPayer  'apply filter
            newItem.CacheItemID = Me.CacheItemID
            newItem.CacheExpiryMins = Me.CacheExpiryMins
            newItem.ExpiryDateTime = Me.ExpiryDateTime
            newItem.ProcName = Me.ProcName
            newItem.RootName = Me.RootName
            newItem.RootDisplayName = Me.RootDisplayName
            newItem.IsMaxRows = Me.IsMaxRows

            Dim clientIDList = (New List(Of Int32?))

            'apply the row security
            If WebUID.HasValue Then
                ' Collects the distinct client IDs the web user may see, taken from the row
                ' security data.
                clientIDList = DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(, WebUID).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If


            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' Keeps a row when no WebUID was given, its CLIENTID is null, or its CLIENTID
                    ' is in the user's list; and, when IsNotTaxPayer is requested, only rows
                    ' flagged ISNOTTAXPAYER. Example: list {3, 7} keeps clients 3, 7 and null,
                    ' drops 5. ToList runs the query inside this Try.
                    rows = From row In Me.MasterData.AsEnumerable()
                           Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDList.Contains(row.Field(Of Int32?)(Fields.CLIENTID))) _
                           AndAlso (If(newItem.IsNotTaxPayer, newItem.IsNotTaxPayer AndAlso row.Field(Of Boolean)(Fields.ISNOTTAXPAYER), True))
                           Select row
                    rows = rows.ToList()

                Catch ex As System.Exception
                    ' Any failure in the query, such as a missing column, is rethrown wrapped with
                    ' the cache name.
                    Throw New System.Exception("Linq filtering exception for TSJType_Usage", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows pass, Clone gives a
                ' table with the columns but no rows.
                If rows IsNot Nothing AndAlso (rows.Count > 0) Then
                    newItem.MasterData = rows.CopyToDataTable
                Else
                    newItem.MasterData = Me.MasterData.Clone
                End If

            Else
                ' Copy duplicates both schema and rows, so the caller gets its own table.
                newItem.MasterData = Me.MasterData.Copy
            End If
            Return newItem
        End Function

    End Class
    ''' <summary>
    ''' Column names used to read fields from the returned DataTable rows.
    ''' </summary>
    Public Module Fields

        Public TAXRETURNID As String = "TAXRETURNID"
        Public ISNOTTAXPAYER As String = "ISNOTTAXPAYER"

        Public CLIENTID As String = "CLIENTID"

    End Module
End Namespace
