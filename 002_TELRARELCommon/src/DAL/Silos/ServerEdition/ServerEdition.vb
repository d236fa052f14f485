' Loads the server edition through the usp_System_GetServerEdition stored procedure and keeps the
' results in an in-memory list of cache items that expire by time. API.Get first drops expired
' entries and reuses the item with the latest expiry, if one remains. Otherwise it opens a
' connection with the stored credentials, fills a DataTable, trims it to MaxRows and adds it to
' the list. The procedure takes no parameters, so CacheItem supplies an empty parameter list and
' any unexpired cached item can answer a call.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces
Imports SqlClient = Microsoft.Data.SqlClient
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.ServerEdition
'******************************************************************************************************************************
'***** REQUIRED
'*****
'***** Validates the presence of the primary base object, initialises timers, establishes a connection and runs the stored proc
'*****
'******************************************************************************************************************************

    ''' <summary>
    '''     All exposed methods return the base cacheItem object
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Server, database, user name and password, passed to Connection.OpenConn on each load.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServerEdition"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; two items with the same ID
                ' also give False.
                Return (From item In CacheItemList
                            Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        '''     Retrieve cache item from memory or invoke retrieval
        ''' </summary>
        Public Function [Get]() As CacheItem 
            ' Default result used when the cache is empty; its ProcName becomes the command text
            ' for the load.
            Dim waiting As CacheItem = New CacheItem() With {.ProcName = "usp_System_GetServerEdition", .RootName = "ServerEdition", .RootDisplayName = "ServerEdition"}
            Dim performAs As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Remove all expired items from cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Get the most recent cache item
                For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                    waiting = item
                    Exit For
                Next

                ' Only an item without MasterData is loaded from the database; a cached item skips
                ' straight to the max-rows check.
                If waiting.MasterData Is Nothing Then

                    ' The current tick count becomes the new item's CacheItemID, which CacheExists
                    ' looks up later.
                    waiting.CacheItemID = Date.Now.Ticks
                    waiting.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetServerEdition)
                    waiting.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetServerEdition)
                    waiting.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetServerEdition)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim dtStart = Date.Now.Ticks

                    waiting.Parameters = waiting.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = waiting.QueryTimeout, .CommandText = waiting.ProcName}
                        cmd.Parameters.AddRange(waiting.SQLParameters.ToArray())

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check for excessive rows & truncate if required
                        Dim rowCount As Integer = dt.Rows.Count
                        ' With MaxRows 500 and 750 rows returned, IsMaxRows is set and only the
                        ' first 500 rows are kept.
                        If rowCount > waiting.MaxRows Then
                            waiting.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CInt(waiting.MaxRows)).CopyToDataTable
                        End If

                        'Finalise
                        waiting.MasterData = dt
                        ' The item is added only after a successful fill, so a load that throws
                        ' earlier never enters the cache.
                        CacheItemList.Add(waiting)
                        waiting.Finalise(performAs, dtStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go into a different Finalise argument from other exceptions.
                        waiting.Finalise(performAs, dtStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        waiting.Finalise(performAs, dtStart, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed load returns at once and skips the max-rows handler.
                    If Not waiting.Success Then Return waiting
                End If

                If waiting.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(waiting)
                Return waiting
            Finally
                ' Runs on every exit, including cache hits and early returns, so the hourglass
                ' shown before the query is always hidden.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Always empty, because the procedure is called without parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) 
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim response As New List(Of SqlClient.SqlParameter)
                response.AddRange(SQLParameters)
                Return response 
            End Get
        End Property

        ''' <summary>
        '''     Parameterless constructor
        ''' </summary>
        Public Sub New()
            MyBase.new()
        End Sub


    End Class

    Public Module Fields
        Public SERVEREDITION As String = "SERVEREDITION"
    End Module
End Namespace
