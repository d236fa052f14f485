' Loads the PFIC sale rows for a tax return through a stored procedure. Each result is cached in
' the API instance, and each caller gets a copy filtered by row security. Get runs in order: it
' checks security, resolves the caller's user name, purges expired entries and looks for a cached
' match on TaxReturnID. On a miss it queries the database, caps the rows at MaxRows and adds the
' new item to the cache before finalising it. The result always goes through CacheItem.ApplyLinq,
' which returns a filtered copy, and Fields names the columns that filter reads.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Namespace DAL.Silos.TaxReturn_PFICSale
    Public Class API
        ''' <summary>
        ''' These credentials are used to open a new connection on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' A thread-safe collection shared by all Get calls on this instance; entries stay in it
        ''' until the purge in Get finds them expired.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.CacheItem)
        Friend Property CacheName As String = "TaxReturn_PFICSale"

        ''' <summary>
        ''' True only when exactly one cached entry carries this id; ids are the clock ticks taken
        ''' when an entry was loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
                                            Optional TaxReturnID As Integer? = Nothing,
                                            Optional WebUID As Integer? = Nothing
                                        ) As CacheItem
            Dim resultItem As CacheItem
            Dim dbConnection As Connection
            Dim cmd As SqlClient.SqlCommand
            Dim adp As SqlClient.SqlDataAdapter
            Dim dt As DataTable
            Dim start As Long
            Dim CacheUserName As String

            ' The new item already carries its procedure and root names, so on a cache miss it can
            ' be filled and cached as it is.
            resultItem = New CacheItem(TaxReturnID)
            resultItem.ProcName = "usp_GetTaxReturn_PFICSale"
            resultItem.RootName = "TaxReturn_PFICSale"
            resultItem.RootDisplayName = "TDO"

            CacheUserName = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' When row security is on, a call without a WebUID is finalised and returned at
                ' once, with no cache lookup or query.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return resultItem
                End If

                If WebUID.HasValue Then
                    ' The security lookup supplies the composite user name that Finalise records;
                    ' if the lookup fails, its error message is returned instead.
                    Dim cacheItemDBUser_DALSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not cacheItemDBUser_DALSecurity.Success Then
                        resultItem.Finalise(CacheUserName, Nothing, cacheItemDBUser_DALSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return resultItem
                    End If

                    ' Reads the first row, so a successful lookup must return at least one row.
                    CacheUserName = cacheItemDBUser_DALSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' clean cache - remove expired items
                For n = 1 To CacheItemList.Count
                    ' The loop takes and re-adds each item present when it starts, one per pass,
                    ' putting back only items whose ExpiryDateTime is still in the future. For
                    ' example, three entries with one expired leave two.
                    Dim taken As TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale.CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' check if item is in cache already and if so use it
                For Each cachedItem In From item In CacheItemList
                                       Order By item.ExpiryDateTime Descending
                    ' Entries are scanned newest expiry first, so the freshest entry whose
                    ' TaxReturnID matches exactly (ExactMatch) is reused.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            resultItem = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            resultItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' if nothing then get a fresh copy
                If resultItem.MasterData Is Nothing Then
                    ' A cache miss is detected by MasterData still being Nothing. The ticks give
                    ' the new entry its id, and the timeout, expiry and row cap come from
                    ' per-procedure settings.
                    resultItem.CacheItemID = Date.Now.Ticks
                    resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_PFICSale)
                    resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_PFICSale)
                    resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_PFICSale)

                    dbConnection = New Connection
                    cmd = Nothing
                    adp = New SqlClient.SqlDataAdapter
                    dt = New DataTable
                    start = Date.Now.Ticks
                    resultItem.Parameters = resultItem.SQLParameters
                    Try
                        ' The hourglass is shown only on a cache miss, but the outer Finally hides
                        ' it on every exit from Get.
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' A failed open becomes an Exception, so it is reported through the
                        ' general catch below.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultItem.QueryTimeout,
                            .CommandText = resultItem.ProcName
                        }
                        cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                        adp.SelectCommand = cmd

                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' loads the rows; EndLoadData turns them back on.
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        ' check for max rows - if over returned max, then get max rows only
                        Dim iCount = dt.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and only the first 500 rows are kept.
                        If iCount > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
                        End If

                        resultItem.MasterData = dt

                        ' Only a load that completed without throwing reaches this line, so failed
                        ' queries are never cached.
                        CacheItemList.Add(resultItem)

                        resultItem.Finalise(CacheUserName, start, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other exceptions go to Finalise in different argument
                        ' positions, so each kind can be reported separately.
                        resultItem.Finalise(CacheUserName, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        resultItem.Finalise(CacheUserName, start, Nothing, ex, Nothing, False)
                    Finally
                        If Not dbConnection Is Nothing Then
                            dbConnection.CloseConn()
                        End If
                        dbConnection.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load returns here without row filtering or the max-rows handler.
                    If Not resultItem.Success Then
                        Return resultItem
                    End If
                End If

                ' The handler runs for capped results whether they came from the cache or from a
                ' fresh query.
                If resultItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
                End If

                ' Callers always get a filtered copy and never the cached instance, so editing the
                ' returned table leaves the cache unchanged.
                Return resultItem.ApplyLinq(
                            WebUID:=WebUID
                        )
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' TaxReturnID is the cache key that Get matches on and the only stored-procedure
        ''' parameter.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' A new parameter is built on every read, because one SqlParameter cannot belong to two
        ''' commands' collections.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                LinqParameters = New List(Of SqlClient.SqlParameter)
                LinqParameters.AddRange(SQLParameters)
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Returns a new item with copied metadata and leaves the cached item untouched. With a
        ''' WebUID, rows are kept when CLIENTID is null or among the user's clients: if the user is
        ''' granted 5 and 7, rows with 5, 9 and null leave 5 and null.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim cloneCacheItem As CacheItem

            Dim CurrentUserClientIDs As List(Of Integer?)

            cloneCacheItem = New CacheItem(TaxReturnID)
            cloneCacheItem.CacheItemID = CacheItemID
            cloneCacheItem.CacheExpiryMins = CacheExpiryMins
            cloneCacheItem.ExpiryDateTime = ExpiryDateTime
            cloneCacheItem.ProcName = ProcName
            cloneCacheItem.RootName = RootName
            cloneCacheItem.RootDisplayName = RootDisplayName
            cloneCacheItem.IsMaxRows = IsMaxRows

            CurrentUserClientIDs = New List(Of Integer?)
            If WebUID.HasValue Then
                CurrentUserClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(
                    RENNONOR.DataLayer.RowSecurity.Get(
                        Nothing, WebUID, False, True
                    ).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    rows = From row As DataRow In MasterData
                           Where (
                                            Not WebUID.HasValue OrElse
                                            Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse
                                            CurrentUserClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                        )
                           Select row
                Catch ex As Exception
                    ' pass this Exception back so it reaches the top level error handler and is available in the UI
                    ' because we would normally want LINQ expection handled at the top level because at the low level 
                    ' we don't know where the the cache data is going to be used
                    Throw New Exception("Linq filtering exception for TaxReturn_PFICSale", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives
                ' the same columns with no rows.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    cloneCacheItem.MasterData = rows.CopyToDataTable
                Else
                    cloneCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID, Copy duplicates schema and data so the caller cannot change
                ' the cached table.
                cloneCacheItem.MasterData = MasterData.Copy
            End If

            Return cloneCacheItem
        End Function
    End Class

    ''' <summary>
    ''' Column names in the procedure's result set; CLIENTID is the one ApplyLinq filters on.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public HASTAXPFICSALE As String = "HASTAXPFICSALE"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WINSCREENID As String = "WINSCREENID"
    End Module
End Namespace
