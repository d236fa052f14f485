' Serves the DBUser_SQLServerList stored procedure result through an in-memory cache keyed by the
' IsNotSystem flag. API.Get first drops expired entries, then looks for a reusable entry, and only
' queries SQL Server when none matches. A fresh result is capped at the configured row limit and
' stored in CacheItemList. Every result, cached or fresh, then goes through CacheItem.ApplyLinq,
' which hands the caller a new item with its own filtered table. The show and hide hourglass
' callbacks, LastActivityDateTime and HandleDALIsMaxRows on RENNONOR are the shared state touched
' on each call.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_SQLServerList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all calls to Get on this instance; BlockingCollection lets concurrent callers take
    ''' and add entries without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_SQLServerList"

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Looks an entry up by its CacheItemID, which Get sets to Date.Now.Ticks when it loads data;
    ''' it is True only when exactly one entry carries that ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get

            CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

        End Get
    End Property

    ''' <summary>
    ''' Returns a new CacheItem on success, or the unfinished item itself when the load fails, so
    ''' callers must check Success.
    ''' </summary>
    Public Function [Get](Optional IsNotSystem As Boolean = False) As CacheItem

        'create the cache item and give it a default name so there is always something in the 'cache' to track
        Dim currentCacheItem As New CacheItem(IsNotSystem) With {.ProcName = "usp_Permissions_GetDBUser_SQLServerList", .RootName = "DBUser_SQLServerList", .RootDisplayName = "DBUser_SQLServerList"}
        Dim queryException As String = Nothing

        'keep a tab on the last time the web service got a request
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'clear expired cache items
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, so each entry present at the start is taken once.
                ' Expired entries are dropped, and live ones are re-added at the back of the
                ' default queue.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'check the cache
            For Each CachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Newest expiry is tried first, so the freshest matching entry wins. An item whose
                ' MasterData stays Nothing after this loop means a database load is needed.
                If CachedItem.IsMaxRows Then
                    'if stored data is max rows
                    If GeneralHelpers.ExactMatch(CachedItem.IsNotSystem, New Boolean?(IsNotSystem)) Then
                        ' A capped result may be missing rows past the limit, so it is reused only
                        ' for the identical flag and never filtered further.
                        currentCacheItem = CachedItem
                        Exit For
                    End If
                Else
                    'if the stored data is not max rows
                    If Not CachedItem.IsNotSystem OrElse CachedItem.IsNotSystem = IsNotSystem Then
                        ' An uncapped entry loaded with IsNotSystem False holds every row, so it
                        ' can also serve a True request, which ApplyLinq narrows. A True entry
                        ' only serves True requests.
                        currentCacheItem = CachedItem
                        Exit For
                    End If
                End If
            Next

            'if there are no cached data
            If currentCacheItem.MasterData Is Nothing Then

                ' The tick count becomes the ID that CacheExists searches for.
                currentCacheItem.CacheItemID = Date.Now.Ticks
                currentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)
                currentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)
                currentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)

                'create the database connection
                Using dbConn As New Connection
                    'create the command
                    Dim dbCmd As SqlCommand
                    Using dataAdapter As New SqlDataAdapter

                        Dim tempDataTable As New DataTable
                        Dim dataTableRows As Integer
                        Dim queryStartTicks As Long = Date.Now.Ticks
                        ' SQLParameters builds a new list from IsNotSystem on every read, so the
                        ' stored list and the command's list are separate objects.
                        currentCacheItem.Parameters = currentCacheItem.SQLParameters
                        Try
                            RENNONOR.ShowDALHourGlass?.Invoke
                            ' A failed open is thrown here only so that the general Catch below
                            ' records it through Finalise; Get does not throw it to the caller.
                            If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                dbCmd = New SqlCommand With {
                                    .Connection = dbConn.Conn,
                                    .CommandType = System.Data.CommandType.StoredProcedure,
                                    .CommandTimeout = currentCacheItem.QueryTimeout,
                                    .CommandText = currentCacheItem.ProcName
                                }
                                dbCmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)
                                dataAdapter.SelectCommand = dbCmd
                                tempDataTable.BeginLoadData()
                                dataAdapter.Fill(tempDataTable)
                                tempDataTable.EndLoadData()
                                dataTableRows = tempDataTable.Rows.Count
                                ' If MaxRows has no value, the comparison yields Nothing and no
                                ' cap is applied. With MaxRows 500 and 620 rows returned,
                                ' IsMaxRows becomes True and the first 500 rows are kept.
                                If dataTableRows > currentCacheItem.MaxRows Then
                                    currentCacheItem.IsMaxRows = True
                                    tempDataTable = tempDataTable.AsEnumerable.Take(currentCacheItem.MaxRows.Value).CopyToDataTable
                                End If
                                currentCacheItem.MasterData = tempDataTable
                                ' The entry joins the cache only after a successful fill; failed
                                ' loads are never stored.
                                CacheItemList.Add(currentCacheItem)
                                currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, Nothing, Nothing, False)
                            Else
                                Throw New Exception(dbConn.ConnectionError)
                            End If
                        Catch ex As SqlException
                            currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, ex, Nothing, False)
                        Finally
                            dbConn?.CloseConn
                        End Try

                    End Using

                    ' Success is read after Finalise has run in every path. A failed item skips
                    ' the max-rows handler and ApplyLinq.
                    If currentCacheItem.Success = False Then
                        Return currentCacheItem 'return early and signal error to calling procedure
                    End If

                End Using

            End If

            ' Fires for cache hits as well as fresh loads whenever the entry served was capped.
            If currentCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)

            'return the cached data to the calling procedure
            [Get] = currentCacheItem.ApplyLinq(IsNotSystem)

        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked
            ' and the early return on failure.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' Part of the cache key and the filter: False means all rows, True means only rows whose
    ''' ISNOTSYSTEM column is True.
    ''' </summary>
    Public Property IsNotSystem As Boolean

    ''' <summary>
    ''' Yields one bit input parameter named IsNotSystem, built from the current property value each
    ''' time it is read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem)
            }
        End Get
    End Property

    ''' <summary>
    ''' Always a new list holding the same single parameter, so ApplyLinq's filtering branch is the
    ''' one taken.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim TempParams As New List(Of SqlParameter)
            TempParams.AddRange(SQLParameters)
            Return TempParams
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(IsNotSystem As Boolean)
        Me.IsNotSystem = IsNotSystem
    End Sub

    ''' <summary>
    ''' Builds a separate item so the cached table is never handed out. Each branch below produces a
    ''' new DataTable.
    ''' </summary>
    Public Function ApplyLinq(IsNotSystem As Boolean) As CacheItem

        ' The With block overrides the constructor's value, so the copy carries the requested flag
        ' rather than the cached entry's flag.
        Dim NewCacheItem As New CacheItem(Me.IsNotSystem) _
            With {.IsNotSystem = IsNotSystem, .CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim TempList As IEnumerable(Of DataRow)

            Try
                ' With IsNotSystem False every row passes. With True only rows whose ISNOTSYSTEM
                ' is True pass; a DBNull there makes Field throw, which is wrapped below.
                TempList = From rw As DataRow In MasterData.AsEnumerable
                           Where (Not NewCacheItem.IsNotSystem) OrElse (NewCacheItem.IsNotSystem AndAlso rw.Field(Of Boolean)(Fields.ISNOTSYSTEM)) _
                Select rw
                TempList = TempList.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for DBUser_SQLServerList", ex)
            End Try

            ' The rows were read inside the Try. CopyToDataTable throws on an empty
            ' sequence, so no match falls back to Clone: same columns, zero rows.
            If TempList IsNot Nothing AndAlso TempList.Count > 0 Then
                NewCacheItem.MasterData = TempList.CopyToDataTable
            Else
                NewCacheItem.MasterData = MasterData.Clone
            End If

        Else
            ' Copy duplicates structure and rows, keeping the cached table separate from the
            ' caller's.
            NewCacheItem.MasterData = MasterData.Copy
        End If

        'Return the Linq'd data
        Return NewCacheItem

    End Function

End Class

''' <summary>
''' Column names of the procedure's result set; ApplyLinq reads ISNOTSYSTEM by this name.
''' </summary>
Public Module Fields

    Public DBUSERID As String = "DBUSERID"
    Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
    Public USERNAME As String = "USERNAME"
    Public ISALLPASSWORDRESETEMAILPENDING As String = "ISALLPASSWORDRESETEMAILPENDING"

End Module

End Namespace
