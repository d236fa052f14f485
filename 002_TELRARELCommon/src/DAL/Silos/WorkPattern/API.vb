' Fetches the WorkPattern table through the usp_GetWorkPattern stored procedure and keeps each
' result in a per-instance cache of CacheItem objects. Get first drops expired entries and then
' reuses the entry with the latest ExpiryDateTime. Only when no entry remains does it open a
' connection, fill a DataTable, trim it to MaxRows and add the new item to CacheItemList. The
' procedure takes no parameters, so any live entry serves every call, and the cached instance
' itself is returned to the caller.
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.WorkPattern

    Public Class API


        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String
        ''' <summary>
        ''' True only when exactly one cached entry has this ID; two entries sharing an ID also give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)

            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "WorkPattern"
            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get]() As CacheItem

            Dim item As New CacheItem

            item.ProcName = "usp_GetWorkPattern"
            item.RootName = "WorkPattern"
            item.RootDisplayName = "WorkPattern"

            Dim LockedWebUser As String = Nothing

            ' Recorded on every call, whether the cache answers it or not.
            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Takes Count items once each and re-adds only those not yet expired, so one pass
                ' over the queue drops every stale entry.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' The existing item variable is the loop variable, so item becomes the entry with
                ' the latest expiry; with an empty cache it stays the new, unfetched item set up
                ' above.
                For Each item In (From entry In CacheItemList Order By entry.ExpiryDateTime Descending)
                    Exit For
                Next
                If item.MasterData Is Nothing Then
                    ' The ticks become the ID that CacheExists looks up.
                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWorkPattern)
                    item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWorkPattern)
                    item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWorkPattern)
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim data As New DataTable
                    Dim tick As Long = Date.Now.Ticks
                    item.Parameters = item.SQLParameters
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = item.QueryTimeout,
                                .CommandText = item.ProcName
                            }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()
                        Dim count As Integer = data.Rows.Count
                        ' MaxRows is nullable, and when it has no value the comparison is not
                        ' True, so nothing is trimmed. For example, MaxRows 500 with 620 rows
                        ' keeps the first 500 and sets IsMaxRows.
                        If count > item.MaxRows Then
                            item.IsMaxRows = True
                            data = (From row In data.AsEnumerable Take item.MaxRows.Value).CopyToDataTable
                        End If
                        item.MasterData = data
                        ' Reached only after a successful fill, so a failed fetch is never cached.
                        CacheItemList.Add(item)
                        item.Finalise(LockedWebUser, tick, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go to different Finalise arguments, and the
                        ' fetch start tick is passed in both cases.
                        item.Finalise(LockedWebUser, tick, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(LockedWebUser, tick, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed fetch returns here and skips the max-rows handler.
                    If Not item.Success Then
                        Return item
                    End If
                End If
                ' Runs for cached and freshly fetched items alike when their data was trimmed.
                If item.IsMaxRows Then
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If
            Finally
                ' Runs on every exit, even though the hourglass is shown only when a fetch
                ' happens.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try

            Return item

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The procedure is called with no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property

    End Class

End Namespace
