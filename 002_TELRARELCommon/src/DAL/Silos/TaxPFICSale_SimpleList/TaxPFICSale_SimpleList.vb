' Loads TaxPFICSale_SimpleList rows from a stored procedure and keeps them in an in-memory cache
' held by each API instance. Get resolves the calling user when a WebUID is given, drops expired
' cache entries, and then looks for a cached item that covers the requested TaxPFICID and
' TaxReturnID. On a miss it runs the procedure, trims the table to MaxRows, caches the item and
' finalises it. Every successful result then passes through ApplyLinq, which copies the cached
' item's settings and filters its rows by the requested IDs and the user's permitted clients.
' Fields supplies the column names these steps read.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPFICSale_SimpleList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by all calls on this instance; BlockingCollection lets the take-and-re-add pass
        ''' in Get run alongside other calls.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPFICSale_SimpleList"

        ''' <summary>
        ''' True only when exactly one cached entry carries this ID; the IDs come from
        ''' Date.Now.Ticks when an entry is created.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each ID left as Nothing means no filter on that column, both in the procedure parameters
        ''' and in ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional TaxPFICID As Integer? = Nothing, Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' MasterData starts as Nothing, and that is how the code below tells a cache miss from
            ' a hit.
            Dim result As New CacheItem(TaxPFICID, TaxReturnID)
            result.ProcName = "usp_GetTaxPFICSale_SimpleList"
            result.RootName = "TaxPFICSale_SimpleList"
            result.RootDisplayName = "TaxPFICSale_SimpleList"

            Dim callingUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without WebUID returns at once without querying;
                ' the outer Finally still hides the hourglass.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                Dim dbUser_DALSecurityCacheItem As Framework.CacheItem
                If WebUID.HasValue Then
                    dbUser_DALSecurityCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUser_DALSecurityCacheItem.Success Then
                        result.Finalise(callingUsername, Nothing, dbUser_DALSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If
                    ' Read only after the security lookup succeeded; the composite username comes
                    ' from its first row.
                    callingUsername = dbUser_DALSecurityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Count is read once, so each entry present at the start is taken once and
                ' re-added only if unexpired. For example, with three entries of which one has
                ' expired, two remain.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest expiry first, so the most recently stored matching entry wins.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated table may be missing rows, so it is reused only when both IDs
                    ' match exactly.
                    If cachedItem.IsMaxRows Then
                        If ExactMatch(cachedItem.TaxPFICID, TaxPFICID) AndAlso ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' An untruncated entry cached with an ID of Nothing holds rows for every
                        ' value of that ID, so it can serve any request. ApplyLinq narrows it
                        ' afterwards. For example, an entry cached as (Nothing, 7) serves a
                        ' request for (5, 7).
                        If Not cachedItem.TaxPFICID.HasValue OrElse ExactMatch(cachedItem.TaxPFICID, TaxPFICID) Then
                            If Not cachedItem.TaxReturnID.HasValue OrElse ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                                result = cachedItem
                                Exit For
                            End If
                        End If
                    End If
                Next

                If result.MasterData Is Nothing Then

                    ' Ticks give each new entry an ID for the CacheExists lookup.
                    result.CacheItemID = Date.Now.Ticks

                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPFICSale_SimpleList)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPFICSale_SimpleList)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPFICSale_SimpleList)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim ExecutionStart As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' When the connection fails to open, the thrown exception goes to the
                        ' general Catch and carries the ConnectionError text into Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlCommand With {.Connection = conn.Conn,
                                                                              .CommandType = CommandType.StoredProcedure,
                                                                              .CommandTimeout = result.QueryTimeout,
                                                                              .CommandText = result.ProcName
                                                                             }
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            ' Load-data mode suspends notifications and constraints while Fill
                            ' adds rows.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()
                            Dim RowCount As Integer = dt.Rows.Count

                            ' If MaxRows is 500 and 620 rows come back, only the first 500 are
                            ' kept and the item is flagged as truncated.
                            If RowCount > result.MaxRows Then
                                result.IsMaxRows = True
                                dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
                            End If
                            result.MasterData = dt
                            ' The item is cached only when Fill completes, because any exception
                            ' skips this line.
                            CacheItemList.Add(result)
                            result.Finalise(callingUsername, ExecutionStart, Nothing, Nothing, Nothing, False)
                        Else
                            Throw New Exception(conn.ConnectionError)
                        End If
                    Catch ex As SqlException
                        ' SQL errors take a different Finalise argument slot from other
                        ' exceptions.
                        result.Finalise(callingUsername, ExecutionStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(callingUsername, ExecutionStart, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed item goes back to the caller without being filtered.
                    If Not result.Success Then
                        Return result
                    End If

                End If

                ' The handler runs for both freshly fetched and cached truncated items.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' ApplyLinq builds a new item with its own table, so callers do not share the
                ' cached MasterData.
                Return result.ApplyLinq(TaxPFICID, TaxReturnID, WebUID)

            Finally
                ' This runs on every return path, including the early ones above.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

        Public Sub New()
        End Sub

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxPFICID As Integer?
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' A new list is built on each read, holding both IDs as integer input parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                                        Helpers.ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID),
                                        Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                                      }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxPFICID As Integer?, TaxReturnID As Integer?)
            Me.TaxPFICID = TaxPFICID
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Overloads Function ApplyLinq(TaxPFICID As Integer?, TaxReturnID As Integer?, WebUID As Integer?) As CacheItem

            ' The constructor copies the cached IDs, but the next two lines replace them with the
            ' requested IDs, which drive the filter.
            Dim result As New CacheItem(Me.TaxPFICID, Me.TaxReturnID)

            result.TaxPFICID = TaxPFICID
            result.TaxReturnID = TaxReturnID
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            Dim clientIDs As New List(Of Integer?)

            If WebUID.HasValue Then
                ' These are the distinct client IDs that row security grants this user.
                clientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

                Dim FilteredTable As IEnumerable(Of DataRow)

                Try
                    ' A row passes when no WebUID was given, or the row has no client, or its
                    ' client is permitted. Each ID test is skipped when that ID is Nothing. For
                    ' example, a request for TaxReturnID 7 keeps only rows whose TAXRETURNID is 7.
                    ' The query is deferred and runs when Count and CopyToDataTable enumerate it.
                    FilteredTable = From row In MasterData
                                    Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) AndAlso
                                          (Not result.TaxPFICID.HasValue OrElse (result.TaxPFICID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXPFICID) = result.TaxPFICID)) AndAlso
                                          (Not result.TaxReturnID.HasValue OrElse (result.TaxReturnID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXRETURNID) = result.TaxReturnID))
                                    Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPFICSale_SimpleList", ex)
                End Try

                If FilteredTable IsNot Nothing AndAlso FilteredTable.Count > 0 Then
                    result.MasterData = FilteredTable.CopyToDataTable
                Else
                    ' Clone keeps the schema with no rows, since CopyToDataTable cannot build a
                    ' table from an empty sequence.
                    result.MasterData = MasterData.Clone
                End If

            Else

                ' Copy gives the result its own table with the same rows.
                result.MasterData = MasterData.Copy

            End If

            Return result

        End Function

    End Class

    ''' <summary>
    ''' These column names must match what the procedure returns, because ApplyLinq reads the rows
    ''' by these names.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXPFICID As String = "TAXPFICID"
        Public TAXPFICSALEID As String = "TAXPFICSALEID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXPFICSALEFULLNAME As String = "TAXPFICSALEFULLNAME"

    End Module

End Namespace
