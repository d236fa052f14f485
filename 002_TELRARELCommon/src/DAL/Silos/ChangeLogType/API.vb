Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ChangeLogType

    ''' <summary>
    ''' Data access for change-log types. It has one read path through usp_GetChangeLogType and
    ''' keeps an expiring, row-limited cache in CacheItemList.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ChangeLogType"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID. IDs come from Date.Now.Ticks, so
                ' two loads in the same tick share an ID and this returns False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
    
        Public Function [Get]() As CacheItem

            Dim newCacheItem As CacheItem = New CacheItem

            'set other cache item stuff
            newCacheItem.ProcName = "usp_GetChangeLogType"
            newCacheItem.RootName = "ChangeLogType"
            newCacheItem.RootDisplayName = "ChangeLogType"

            Dim userName As String = Nothing

            'only check for existing cached local if we have to (this helps avoid use of resource locks which in turns helps prevent deadlocks during stress testing)
            '---------------------------------------------------------------------------------------------------------------------------------------------------
            RENNONOR.LastActivityDateTime = Date.Now
            Try

                'clean up any expired caches
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'check if cache exists (and get most recent to allow for max rows comparison)
                For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    ' The procedure takes no parameters, so any live entry can answer the request.
                    ' The entry with the latest ExpiryDateTime is taken and the rest are ignored.
                    newCacheItem = item
                    Exit For
                Next

                'populate the master data if cache item is empty
                If newCacheItem.MasterData Is Nothing Then
                    ' Reached only on a cache miss. The ID and the three settings are read once
                    ' per load and stay with the cached item.
                    newCacheItem.CacheItemID = Date.Now.Ticks
                    newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetChangeLogType)
                    newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetChangeLogType)
                    newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetChangeLogType)

                    Dim conn As Connection = New Connection
                    Dim cmd As SqlCommand
                    Dim dp As SqlDataAdapter = New SqlDataAdapter
                    Dim dt As DataTable = New DataTable

                    'populate the parameters (we use a getter method so when we repopulate after we have a max rows value, we get the evaluation done again)
                    '------------------------------------------------------------------------------------------------------------------------------------------
                    Dim start As Long = DateTime.Now.Ticks
                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'open connection
                        If Not conn.OpenConn(_appDbCredentials.Server,
                                             _appDbCredentials.Database,
                                             _appDbCredentials.UserName,
                                             _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        'create command
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
                        cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                        dp.SelectCommand = cmd

                        'load table (Fill method opens conn, executes command and disconnects)
                        dt.BeginLoadData()
                        ' OpenConn has already opened the connection, so Fill leaves it open and
                        ' the Finally block closes it.
                        dp.Fill(dt)
                        dt.EndLoadData()

                        'handle max rows situation
                        If dt.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If

                        'save master data in the cache item
                        newCacheItem.MasterData = dt

                        'add cache item to the cache list
                        CacheItemList.Add(newCacheItem)

                        'enable SQL auditing
                        newCacheItem.Finalise(userName, start)
                        Exit Try

                    Catch sqlExc As SqlException
                        ' An exception before the Add leaves the item out of CacheItemList, so the
                        ' next call queries again.
                        newCacheItem.Finalise(userName, start, sqlException:=sqlExc)
                        Exit Try

                    Catch exc As Exception
                        newCacheItem.Finalise(userName, start, exception:=exc)
                        Exit Try

                    Finally
                        'tidy up
                        conn?.CloseConn()
                        conn.Dispose()
                        dp.Dispose()

                    End Try

                    'check return value
                    If Not newCacheItem.Success Then Return newCacheItem

                End If

                'handle max row situation
                If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

            Finally
                ' Runs on every call, including cache hits where the hourglass was never shown and
                ' the early return after a failed load.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            'return
            '------
            Return newCacheItem
        
        End Function

    End Class

    'cache expiry helper class
    '-------------------------
    Public Class CacheExpiry

    End Class

    'cache item 
    '----------
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Always an empty list, so every command is built with no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                'The DB contains no parameters.
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As List(Of SqlParameter) = New List(Of SqlParameter)

                'add all sql params (excluding any return parameters)
                params.AddRange(SQLParameters)

                'return
                Return params
            End Get
        End Property

    End Class

    Public Module Fields

        'this list should only contain fields that are present in linq cachitem declaration
        '--------------------------------------------------------------------------------------

        Public CHANGELOGTYPEID As String = "CHANGELOGTYPEID"

        Public CHANGELOGTYPENAME As String = "CHANGELOGTYPENAME"

    End Module

End Namespace
