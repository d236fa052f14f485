' Fetches the client export email notification list from a stored procedure and caches each result
' as a CacheItem in memory. Get first drops expired entries and then returns the cached item with
' the latest expiry. Only when the cache is empty does it open a connection, run the procedure,
' cap the rows and add the new item. The timeout, expiry minutes and row cap come from the data
' layer's settings for this procedure, and the RENNONOR hourglass and max-rows callbacks are
' raised around the work.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHClientExportLog_EmailNotificationList


#Region "API"

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "CCHClientExportLog_EmailNotificationList"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so no match and a duplicate ID both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Function [Get]() As CacheItem
            Dim result As New CacheItem With {
                .ProcName = "usp_GetCCHClientExportLog_EmailNotificationList",
                .RootName = "CCHClientExportLog_EmailNotificationList",
                .RootDisplayName = "CCHClientExportLog_EmailNotificationList"
            }
            Dim methodToCache As String = Nothing
            ' Stamped on every call, including calls the cache answers.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Purge pass: each item present at the start is taken once and added back only if
                ' its expiry is still in the future, so expired items drop out and live ones move
                ' to the back.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Assigns the cached item with the latest expiry to result and stops. With an
                ' empty cache the body never runs, so result stays the new item whose MasterData
                ' is Nothing, and the database branch below runs.
                For Each result In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    Exit For
                Next

                If result.MasterData Is Nothing Then
                    ' The tick count at creation becomes the ID that CacheExists looks up.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCCHClientExportLog_EmailNotificationList)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCCHClientExportLog_EmailNotificationList)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCCHClientExportLog_EmailNotificationList)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim data As New DataTable
                    Dim startTimeTicks As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new empty list on each read, so this list and the one
                    ' added to the command are separate objects.
                    result.Parameters = result.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()

                        ' With MaxRows 500 and 750 rows fetched, only the first 500 rows are kept
                        ' and IsMaxRows is set. If MaxRows is Nothing, the nullable comparison is
                        ' not True and no cap applies.
                        If data.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            data = data.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If

                        result.MasterData = data
                        ' Only a fill that succeeded reaches this line, so a failed query never
                        ' enters the cache.
                        CacheItemList.Add(result)
                        result.Finalise(methodToCache, startTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        result.Finalise(methodToCache, startTimeTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(methodToCache, startTimeTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed call returns here, so the max-rows callback is skipped.
                    If Not result.Success Then Return result
                End If

                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

#End Region

End Namespace
