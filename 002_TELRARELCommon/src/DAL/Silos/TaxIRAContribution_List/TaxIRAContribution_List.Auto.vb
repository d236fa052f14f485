' Loads the IRA contribution rows for a tax return by running usp_GetTaxIRAContribution_List, and
' caches each result inside its API instance. API.Get drops expired cache entries first. It then
' reuses the cached CacheItem with the latest expiry whose TaxReturnID matches exactly. On a miss
' it runs the query, caps the rows, and caches the new item. CacheItem carries the filter value
' and builds the SQL parameters.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxIRAContribution_List

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Property TaxReturnID As Integer?

        ''' <summary>
        ''' Creates new SqlParameter objects on every read, so the set stored in Parameters and the
        ''' set added to the command are separate instances; one parameter cannot belong to two
        ''' parameter collections.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)

            Get
                Return New List(Of SqlParameter) From
                    {Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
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

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

    End Class

    Public Class CacheExpiry

        Public Sub New()
        End Sub

    End Class

    Public Class API

        ''' <summary>
        ''' Per-instance cache; BlockingCollection lets concurrent calls to Get take items and add
        ''' them back.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxIRAContribution_List"

        ''' <summary>
        ''' True only when exactly one cached item has this id; no match, or two items stamped with
        ''' the same tick, gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

            Get
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get

        End Property

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxIRAContribution_List", .RootName = "TaxIRAContribution_List", .RootDisplayName = "TaxIRAContribution_List"}

            Dim currentWebUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' One pass over the Count items present at the start: each is taken out and put
                ' back only if it has not expired, so expired entries are dropped.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Entries with the latest expiry are checked first, so the freshest match wins;
                ' both branches accept only an exact TaxReturnID match.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)

                    If cachedItem.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        Else
                            Continue For
                        End If

                    Else

                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        End If

                    End If

                Next

                ' MasterData is still Nothing only when no cached item matched, so the query runs
                ' only on a cache miss.
                If result.MasterData Is Nothing Then

                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_List)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_List)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_List)

                    Dim conn As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = DateTime.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        sqlCmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlAdaptor.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        sqlAdaptor.Fill(dt)
                        dt.EndLoadData()

                        Dim actualRows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and IsMaxRows becomes True.
                        If actualRows > result.MaxRows Then

                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable

                        End If

                        result.MasterData = dt

                        ' If anything throws before this line, control goes to a Catch and nothing
                        ' is added to the cache.
                        CacheItemList.Add(result)

                        result.Finalise(currentWebUsername, start)

                    Catch sqlEx As SqlException

                        result.Finalise(currentWebUsername, start, , , sqlEx)

                    Catch ex As Exception

                        result.Finalise(currentWebUsername, start, , ex)

                    Finally

                        ' Runs whether or not the query threw.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdaptor.Dispose()

                    End Try

                    ' A failed query returns here without calling the max-rows handler.
                    If Not result.Success Then Return result

                End If

                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                Return result

            Finally

                ' Runs on every exit, including cache hits where the busy indicator was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column names of the procedure's result set, used to read fields from MasterData.
        ''' </summary>
        Public TAXIRACONTRIBUTIONID As String = "TAXIRACONTRIBUTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TSJTYPENAME As String = "TSJTYPENAME"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CONTRIBUTIONAMT As String = "CONTRIBUTIONAMT"
        Public IRATYPENAME As String = "IRATYPENAME"

    End Module

End Namespace
