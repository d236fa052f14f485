' Caches compensation type rows returned by usp_GetCompensationType and serves them through
' API.Get. Get sweeps out expired CacheItem entries and reuses one that can cover the requested
' CompensationTypeID. Otherwise it runs the procedure, caps the row count and stores the new item.
' The item then passes through CacheItem.ApplyLinq, which copies it and narrows its rows to the
' requested ID. Fields lists the result columns, and ApplyLinq reads COMPENSATIONTYPEID when it
' filters.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Reflection
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CompensationType
Public Class API
    ''' <summary>
    ''' Read on each cache miss to open the connection.
    ''' </summary>
    ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Per-instance store shared by all calls to Get on this API. Items stay until a sweep finds
    ''' them expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CompensationType"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional CompensationTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' Starts as an empty item keyed by the requested ID. If a cached item fits, that item
        ' replaces it.
        Dim resultItem As New CacheItem(CompensationTypeID) With {
                .ProcName = "usp_GetCompensationType",
                .RootName = "CompensationType",
                .RootDisplayName = "CompensationType"
            }

        Dim compositeUsername As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return resultItem
            End If

            If WebUID.HasValue Then
                ' Resolves WebUID through the security data layer. A failed lookup returns at once
                ' with that lookup's error message, and no query is run.
                Dim cached = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cached.Success Then
                    resultItem.Finalise(compositeUsername, Nothing, cached.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If
                ' The username is read from the first row of the security data and passed to every
                ' Finalise call that follows.
                compositeUsername = cached.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Taking and conditionally re-adding each item once removes every entry whose
            ' ExpiryDateTime has passed, and leaves the rest in the collection.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            For Each candidate In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                Dim cachedItem As CacheItem = candidate

                ' Truncated items cannot stand in for other IDs, so the loop skips any whose
                ' CompensationTypeID does not exactly match.
                If candidate.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(candidate.CompensationTypeID, CompensationTypeID) Then
                        Continue For
                    End If
                    resultItem = cachedItem : Exit For
                Else
                    ' An untruncated item fetched with no CompensationTypeID contains all rows and
                    ' can be filtered to any ID later, so it is accepted as well as an exact
                    ' match.
                    If Not candidate.CompensationTypeID.HasValue OrElse GeneralHelpers.ExactMatch(candidate.CompensationTypeID, CompensationTypeID) Then
                        resultItem = cachedItem : Exit For
                    End If
                End If
            Next

            If resultItem.MasterData Is Nothing Then

                ' Ticks give the new item an id for CacheExists.
                resultItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit are looked up per procedure from the data
                ' layer.
                resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCompensationType)
                resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCompensationType)
                resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCompensationType)

                Dim conn As New Connection
                Dim cmd As SqlCommand

                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                resultItem.Parameters = resultItem.SQLParameters         ' This copes with recache

                Try
                    ' Shown only when the database is about to be queried. The outer Finally hides
                    ' it.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultItem.QueryTimeout,
                            .CommandText = resultItem.ProcName
                        }
                    cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim recordCount = dt.Rows.Count
                    ' Rows beyond MaxRows are discarded. For example, 1,200 rows with a MaxRows of
                    ' 1,000 leave 1,000 rows, and IsMaxRows is True.
                    If recordCount > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                    End If

                    resultItem.MasterData = dt

                    ' Added before Finalise. An exception before this line skips it, so the item
                    ' is never cached.
                    CacheItemList.Add(resultItem)

                    resultItem.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' Each failure path passes its exception to Finalise in its own argument
                    ' position, and then Success is checked below.
                    resultItem.Finalise(compositeUsername, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    resultItem.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' Unsuccessful results are handed back as they are and never filtered.
                If Not resultItem.Success Then
                    Return resultItem
                End If
            End If

            If resultItem.IsMaxRows Then
                ' The handler sees the item before filtering, and it runs whether the truncated
                ' item came from the cache or from a new query.
                RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
            End If

            ' Filtering a new CacheItem keeps the cached item's rows intact for later requests.
            Return resultItem.ApplyLinq(CompensationTypeID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Creates a new instance of SharedCache.CacheItem
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Stores the ID used for the query, and later for cache matching. Nothing stands for an
    ''' unfiltered request.
    ''' </summary>
    Sub New(CompensationTypeID As Integer?)
        Me.CompensationTypeID = CompensationTypeID
    End Sub

    Public Property CompensationTypeID As Integer?

    ''' <summary>
    ''' Builds a new list and a new parameter on every read. The value is this item's
    ''' CompensationTypeID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("CompensationTypeID", SqlDbType.Int, ParameterDirection.Input, CompensationTypeID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim listall As New List(Of SqlParameter)
            listall.AddRange(SQLParameters)
            Return listall
        End Get
    End Property

    Public Function ApplyLinq(CompensationTypeID As Integer?) As CacheItem

        ' The initialiser replaces the ID with the requested one. Cache metadata and IsMaxRows are
        ' copied, and MasterData is set below.
        Dim result As New CacheItem(Me.CompensationTypeID) With {
                .CompensationTypeID = CompensationTypeID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A request without an ID keeps every row. With an ID, rows must carry that exact
                ' COMPENSATIONTYPEID, and null values never match.
                rows = From row In Me.MasterData.AsEnumerable
                       Where (If(result.CompensationTypeID.HasValue, row.Field(Of Integer?)(Fields.COMPENSATIONTYPEID) = result.CompensationTypeID, True))
                       Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for CompensationType", ex)
            End Try
            ' An empty match falls back to Clone, because CopyToDataTable cannot build a table
            ' from zero rows. For example, asking for ID 99 when no row has it returns an empty
            ' table with the original columns.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = Me.MasterData.Clone
            End If
        Else
            result.MasterData = Me.MasterData.Copy
        End If

        Return result
    End Function

End Class

''' <summary>
''' These strings must match the column names the procedure returns, because ApplyLinq looks up
''' COMPENSATIONTYPEID by name.
''' </summary>
Public Module Fields
    Public COMPENSATIONTYPEID As String = "COMPENSATIONTYPEID"
    Public COMPENSATIONTYPENAME As String = "COMPENSATIONTYPENAME"
    Public ISOTHER As String = "ISOTHER"
    Public ISRESTRICTEDSTOCKUNITS As String = "ISRESTRICTEDSTOCKUNITS"
    Public ISNOTRESTRICTEDSTOCKUNITS As String = "ISNOTRESTRICTEDSTOCKUNITS"
End Module

End Namespace
