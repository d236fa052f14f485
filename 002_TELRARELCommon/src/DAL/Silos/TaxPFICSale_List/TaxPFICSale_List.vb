' Fetches PFIC sale list rows for a PFIC and/or tax return through the usp_GetTaxPFICSale_List
' stored procedure, caching results in memory on the API instance. Get first drops expired cache
' items, then reuses the latest unexpired item whose two filter values match. Only on a miss does
' it open a connection, fill a DataTable, cap it at the configured row limit and cache it.
' CacheItem holds the filter values and turns them into the SqlParameters sent with the call, and
' the Fields module names the result columns. Timeouts, expiry and row limits are looked up per
' procedure from RENNONOR.DataLayer, and callbacks on RENNONOR signal work in progress and
' truncation.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPFICSale_List

    Public Class API

        ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this API instance; BlockingCollection is thread-safe, so the
        ''' purge loop can take and re-add items while other threads use it.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPFICSale_List"

        ''' <summary>
        ''' True only when exactly one cached item has the given ID; zero matches or duplicates give
        ''' False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function [Get](Optional TaxPFICID As Integer? = Nothing, Optional TaxReturnID As Integer? = Nothing) As CacheItem

            Dim rs As New CacheItem(TaxPFICID, TaxReturnID)

            rs.ProcName = "usp_GetTaxPFICSale_List"
            rs.RootName = "TaxPFICSale_List"
            rs.RootDisplayName = "TaxPFICSale_List"

            Dim errmsg As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now


            Try


                ' With the collection's default queue ordering, taking Count items visits each
                ' item once; expired items are simply not put back.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Searches latest expiry first, so the most recently cached result wins when
                ' several match; both branches apply the same ExactMatch test on TaxPFICID and
                ' TaxReturnID, whether or not the item was truncated.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) AndAlso GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            rs = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) AndAlso GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            rs = item
                            Exit For
                        End If
                    End If
                Next

                ' A miss is detected by the item built above still having no MasterData.
                If rs.MasterData Is Nothing Then

                    ' The tick count doubles as the cache ID that CacheExists looks up.
                    rs.CacheItemID = Date.Now.Ticks
                    rs.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPFICSale_List)
                    rs.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPFICSale_List)
                    rs.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPFICSale_List)

                    'do task
                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New Data.DataTable
                    Dim tick As Long = Date.Now.Ticks

                    rs.Parameters = rs.SQLParameters

                    Try

                        ' The hourglass is shown only on this query path, but the outer Finally
                        ' hides it on every call, cache hits included.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            cmd = New SqlCommand
                            cmd.Connection = conn.Conn
                            cmd.CommandType = Data.CommandType.StoredProcedure
                            cmd.CommandTimeout = rs.QueryTimeout
                            cmd.CommandText = rs.ProcName
                            cmd.Parameters.AddRange(rs.SQLParameters.ToArray)

                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            ' If MaxRows has no value the comparison yields Nothing and nothing is
                            ' truncated; e.g. MaxRows 500 with 620 rows keeps the first 500 and
                            ' sets IsMaxRows.
                            If dt.Rows.Count > rs.MaxRows Then
                                rs.IsMaxRows = True
                                dt = dt.AsEnumerable.Take(rs.MaxRows.Value).CopyToDataTable
                            End If

                            rs.MasterData = dt

                            ' Only a successful fill reaches this point, so a failed query never
                            ' enters the cache.
                            CacheItemList.Add(rs)

                            rs.Finalise(errmsg, tick, Nothing, Nothing, Nothing, False)

                        End If

                    Catch ex2 As SqlException
                        rs.Finalise(errmsg, tick, Nothing, Nothing, ex2, False)
                    Catch ex As Exception
                        rs.Finalise(errmsg, tick, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' On failure the uncached item is returned at once, skipping the max-rows
                    ' handler.
                    If Not rs.Success Then
                        Return rs
                    End If

                End If

                ' Also runs for cache hits, because a cached truncated item keeps IsMaxRows set.
                If rs.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(rs)
                End If

                Return rs

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try


        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem : Inherits DAL.Framework.CacheItem

        Public Property TaxPFICID As Integer?
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Both parameters are always sent, with Nothing passed through when an argument was
        ''' omitted.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter) From
                {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID),
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        'empty constructor
        Public Sub New()

        End Sub

        Public Sub New(TaxPFICID As Integer?, TaxReturnID As Integer?)
            Me.TaxPFICID = TaxPFICID
            Me.TaxReturnID = TaxReturnID
        End Sub

    End Class

    ''' <summary>
    ''' Column names for reading rows of the list result; as Public module fields they are
    ''' assignable variables rather than constants.
    ''' </summary>
    Public Module Fields

        'Column Names
        Public PURCHASEVALUE As String = "PURCHASEVALUE"
        Public SALEDATE As String = "SALEDATE"
        Public SALENOOFUNITS As String = "SALENOOFUNITS"
        Public SALEVALUE As String = "SALEVALUE"
        Public TAXPFICID As String = "TAXPFICID"
        Public TAXPFICSALEID As String = "TAXPFICSALEID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public SOLDINFULL_YNANSWERNAME As String = "SOLDINFULL_YNANSWERNAME"

    End Module

End Namespace
