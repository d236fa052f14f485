' Serves the project complexity types from an in-memory cache, and calls
' usp_GetProjectComplexityType without parameters only when no unexpired item is cached. Get drops
' expired items from the shared BlockingCollection and reuses whichever survivor expires last.
' Otherwise it loads a DataTable, trims it to MaxRows and caches it, then lets Finalise record
' timing and errors. Hourglass and truncation hooks on RENNONOR are raised around the work.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.VisualBasic.CompilerServices
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectComplexityType

    Public Class API
        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
            Me.CacheItemList = New BlockingCollection(Of CacheItem)
            Me.CacheName = "ProjectComplexityType"
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Takes no key, so any unexpired cached item satisfies the call.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim l_CacheItem As New CacheItem()

            l_CacheItem.ProcName = "usp_GetProjectComplexityType"
            l_CacheItem.RootName = "ProjectComplexityType"
            l_CacheItem.RootDisplayName = "ProjectComplexityType"
            Dim sParam As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Takes each item once from the front and re-adds only unexpired ones; the loop
                ' bound is read once, so re-added items are not revisited.
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
                Next

                ' Only the first item in descending-expiry order is used, which is the one whose
                ' expiry lies furthest ahead.
                For Each item In (From ci In Me.CacheItemList Order By ci.ExpiryDateTime Descending)
                    l_CacheItem = item
                    Exit For
                Next

                ' A cache hit already holds MasterData; only the fresh item built above gets here.
                If l_CacheItem.MasterData Is Nothing Then

                    ' The current tick count becomes the ID that CacheExists looks up.
                    l_CacheItem.CacheItemID = Date.Now.Ticks
                    l_CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectComplexityType)
                    l_CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectComplexityType)
                    l_CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectComplexityType)

                    Dim l_Connection As New TELRAREL.Common.DAL.Framework.Connection
                    Dim l_SqlCommand As SqlCommand
                    Dim l_sdAdapter As New SqlDataAdapter
                    Dim l_dTable As New DataTable
                    Dim _StartTicks As Long = Date.Now.Ticks 'time how long it takes

                    l_CacheItem.Parameters = l_CacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is rethrown as a general exception carrying the
                        ' connection's error text.
                        If Not l_Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(l_Connection.ConnectionError)
                        End If

                        l_SqlCommand = New SqlCommand With {
                            .Connection = l_Connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = l_CacheItem.QueryTimeout,
                            .CommandText = l_CacheItem.ProcName
                        }

                        l_SqlCommand.Parameters.AddRange(l_CacheItem.SQLParameters.ToArray)

                        l_sdAdapter.SelectCommand = l_SqlCommand
                        l_dTable.BeginLoadData()
                        l_sdAdapter.Fill(l_dTable)
                        l_dTable.EndLoadData()

                        ' Example: with MaxRows 50 and 80 rows returned, the first 50 rows go into
                        ' a new table and IsMaxRows is set.
                        If (l_dTable.Rows.Count() > l_CacheItem.MaxRows) Then
                            l_CacheItem.IsMaxRows = True
                            l_dTable = l_dTable.AsEnumerable.Take(l_CacheItem.MaxRows).CopyToDataTable
                        End If
                        l_CacheItem.MasterData = l_dTable

                        ' Cached only after the fill succeeds, so a failed query leaves the
                        ' collection unchanged.
                        Me.CacheItemList.Add(l_CacheItem)

                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SqlExceptions go to Finalise's fifth argument, other exceptions to its
                        ' fourth.
                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Closes and disposes the connection and disposes the adapter whether or
                        ' not the query failed.
                        If l_Connection IsNot Nothing Then
                            l_Connection.CloseConn()
                        End If
                        l_Connection.Dispose()
                        l_sdAdapter.Dispose()
                    End Try

                    ' Success reflects what Finalise recorded; a failed item returns before the
                    ' truncation hook.
                    If l_CacheItem.Success = False Then
                        Return l_CacheItem
                    End If
                End If

                If l_CacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(l_CacheItem)
                End If

                Return l_CacheItem

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
