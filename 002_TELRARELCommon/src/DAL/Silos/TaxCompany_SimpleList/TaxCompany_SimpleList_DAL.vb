' Serves TaxCompany_SimpleList rows from an in-memory cache held by each API instance, and runs
' the stored procedure only when no unexpired matching entry exists. When a WebUID is given, Get
' first resolves the caller's SQL user name through DBUser_DALSecurity. It then drops expired
' entries and searches the cache, newest expiry first, for an entry with the same TaxReturnID. On
' a miss it fills a DataTable from the database, caps it at MaxRows, stores the entry and
' finalises it. Callers never receive the cached entry itself: they get a copy from
' CacheItem.ApplyLinq, which removes rows whose client is not on the WebUID's row-security list.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Enumerations
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxCompany_SimpleList

''' <summary>
''' Cache entries live in this instance's CacheItemList, so they are tied to the credentials given
''' to the constructor.
''' </summary>
Public Class API
    'APPDB Cache
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCompany_SimpleList"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' This is the default property, so api(id) reads it. It is True only when exactly one cached
    ''' entry has that CacheItemID, so zero matches or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    'Return a cache item from the relevant silo based on the Linq parameters. Create a new cache item if Ticks = Nothing.
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim currentItem As New CacheItem(TaxReturnID) With {.ProcName = "usp_" & "GetTaxCompany_SimpleList", .RootName = "TaxCompany_SimpleList", .RootDisplayName = "TaxCompany_SimpleList"}
        Dim SQLUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now()

        Try

            ' With row security on, a call without a WebUID gets an item finalised with the last
            ' flag True. It returns before the cache or the database is touched.
            If RENNONOR.IsRowSecurity = True AndAlso Not WebUID.HasValue Then
                currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return currentItem
            End If

            If WebUID.HasValue Then
                Dim dalResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' If the security lookup fails, its extended error message is returned. Otherwise
                ' the composite user name from the first row is passed to every later Finalise.
                If Not dalResult.Success Then
                    currentItem.Finalise(SQLUserName, Nothing, dalResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return currentItem
                Else
                    SQLUserName = dalResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Count is read once at the start, so each entry is taken exactly once and re-added
            ' only if its ExpiryDateTime is still in the future. Example: 3 entries with one
            ' expired gives 3 iterations and leaves 2 entries.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then Me.CacheItemList.Add(taken)
            Next

            'DS need to order the CacheItems with most recent first, else the generic code will fetch the oldest from cache. Useful for Realtime data.
            For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' Both branches need an exact TaxReturnID match. A truncated (IsMaxRows) entry is
                ' skipped otherwise.
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        Continue For
                    Else
                        currentItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        currentItem = item
                        Exit For
                    End If
                End If
            Next

            ' A freshly built CacheItem has no MasterData, so Nothing here means the search found
            ' no usable entry.
            If currentItem.MasterData Is Nothing Then 'DS not found in cache
                ' The current tick count becomes the entry's CacheItemID, which CacheExists looks
                ' up.
                currentItem.CacheItemID = DateTime.Now().Ticks
                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(SprocEnums.usp_GetTaxCompany_SimpleList)
                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(SprocEnums.usp_GetTaxCompany_SimpleList)
                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(SprocEnums.usp_GetTaxCompany_SimpleList)
                Dim appConnection As New Connection()
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim performanceTimer As Long = Date.Now.Ticks

                currentItem.Parameters = currentItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not appConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(appConnection.ConnectionError)
                    Else
                        sqlCmd = New SqlCommand() With {.Connection = appConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        sqlCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray())
                        dataAdapter.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        dataAdapter.Fill(dt)
                        dt.EndLoadData()
                        ' Fill loads every row, then anything past MaxRows is dropped. Example:
                        ' with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and the
                        ' first 500 rows are kept.
                        If dt.Rows.Count > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable()
                        End If
                        currentItem.MasterData = dt
                        ' The entry joins the cache before Finalise. If opening the connection or
                        ' Fill throws, nothing is added.
                        CacheItemList.Add(currentItem)
                        currentItem.Finalise(SQLUserName, performanceTimer, Nothing, Nothing, Nothing, False)
                    End If
                Catch sqlEx As SqlException
                    currentItem.Finalise(SQLUserName, performanceTimer, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    currentItem.Finalise(SQLUserName, performanceTimer, Nothing, ex, Nothing, False)
                Finally
                    appConnection?.CloseConn()
                    appConnection.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' A failed query returns the raw item without row filtering. Success reflects what
                ' Finalise recorded.
                If Not currentItem.Success Then Return currentItem
            End If

            ' Runs for truncated entries whether they came from the cache or from a fresh query.
            If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            Return currentItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class

Public Class CacheExpiry
End Class

''' <summary>
''' TaxReturnID is both the only stored procedure input and the key that API.Get compares against
''' cached entries.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property [TaxReturnID] As Integer?
    ''' <summary>
    ''' Builds a new list on each read from the current TaxReturnID, so a later change to the
    ''' property shows up here.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub
    ''' <summary>
    ''' Works on a new CacheItem that holds copied metadata, so callers never touch the cached
    ''' DataTable. With a WebUID, the allowed client IDs come from RowSecurity for that user. Rows
    ''' with a Nothing CLIENTID are kept, and other rows only if their CLIENTID is on the list.
    ''' Example: allowed {3, 7} and rows with CLIENTID 3, 5 and Nothing keep 3 and Nothing.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        'Return a copy of the MasterData (stored in cache) with Linq filters applied i.e. usp_GetXXX_SimpleList @Yr = 2015, @CreditorID = 26 has already run from the DB.
        Dim LinqedData As IEnumerable(Of DataRow)
        Dim LinqedCacheItem As New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
            }

        Dim allowedClientIDList As New List(Of Integer?)
        If WebUID.HasValue Then allowedClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        If WebUID.HasValue Then

            Try
                LinqedData = Me.MasterData _
                    .AsEnumerable _
                    .Where(Function(row As DataRow)
                               Dim allowed As Boolean = True
                               'No point in testing i.e. assume security is OK if row contains no client info
                               If WebUID.HasValue Then
                                   If row.Field(Of Integer?)(DAL.Silos.TaxCompany_SimpleList.Fields.CLIENTID).HasValue Then allowed = allowedClientIDList.Contains(row.Field(Of Integer?)(Silos.TaxCompany_SimpleList.Fields.CLIENTID))
                               End If

                               Return allowed
                           End Function) _
                    .Select(Function(row As DataRow) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxCompany_SimpleList", ex)
            End Try

            If Not LinqedData Is Nothing AndAlso LinqedData.Count > 0 Then
                LinqedCacheItem.MasterData = LinqedData.CopyToDataTable
            Else
                ' When no row survives, Clone gives the same columns with zero rows, because
                ' CopyToDataTable cannot build a table from an empty sequence.
                LinqedCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Without a WebUID, Copy returns all rows and the schema as a separate table.
            LinqedCacheItem.MasterData = Me.MasterData.Copy
        End If

        Return LinqedCacheItem
    End Function
End Class


''' <summary>
''' Column names used to read values from MasterData rows.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXCOMPANYFULLNAME As String = "TAXCOMPANYFULLNAME"
    Public TAXCOMPANYID As String = "TAXCOMPANYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module

End Namespace
