' Serves a project's action list from an in-memory cache, and runs usp_GetProjectAction_List only
' when no unexpired cached item matches the requested ProjectID. Get sweeps expired items out of
' the shared BlockingCollection and searches the rest, latest expiry first. On a miss it fills a
' DataTable, trims it to MaxRows and caches it, then lets Finalise record timing and errors.
' RENNONOR hooks show and hide the hourglass and report truncated results.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.VisualBasic.CompilerServices
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectAction_List

    Public Class API
        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID; none or several give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
            Me.CacheItemList = New BlockingCollection(Of CacheItem)
            Me.CacheName = "ProjectAction_List"
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A Nothing ProjectID is a key of its own: it is sent as the parameter value and compared
        ''' with cached keys through GeneralHelpers.ExactMatch.
        ''' </summary>
        Public Function [Get](Optional ByVal ProjectID As Integer? = Nothing) As CacheItem

            Dim l_CacheItem As New CacheItem(ProjectID)

            l_CacheItem.ProcName = "usp_GetProjectAction_List"
            l_CacheItem.RootName = "ProjectAction_List"
            l_CacheItem.RootDisplayName = "ProjectAction_List"
            Dim sParam As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Takes each item once from the front and re-adds only unexpired ones; the loop
                ' bound is read once, so re-added items are not revisited.
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
                Next

                ' The matching item that expires last wins; truncated and complete items are
                ' reused alike when ExactMatch accepts their ProjectID.
                For Each item In (From ci In Me.CacheItemList Order By ci.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) Then
                            l_CacheItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) Then
                            l_CacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' A reused item already holds MasterData, so only a miss, still the new item built
                ' above, reaches the query.
                If l_CacheItem.MasterData Is Nothing Then

                    ' The current tick count becomes the ID that CacheExists looks up.
                    l_CacheItem.CacheItemID = Date.Now.Ticks
                    l_CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectAction_List)
                    l_CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectAction_List)
                    l_CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectAction_List)

                    Dim l_Connection As New TELRAREL.Common.DAL.Framework.Connection
                    Dim l_SqlCommand As SqlCommand
                    Dim l_sdAdapter As New SqlDataAdapter
                    Dim l_dTable As New DataTable
                    Dim _StartTicks As Long = Date.Now.Ticks 'time how long it takes

                    ' Kept on the item for Finalise and callers; the command gets its own list
                    ' from a second read.
                    l_CacheItem.Parameters = l_CacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes a general exception carrying the connection's
                        ' error text, handled by the second catch.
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

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are
                        ' copied to a new table and IsMaxRows is set.
                        If (l_dTable.Rows.Count() > l_CacheItem.MaxRows) Then
                            l_CacheItem.IsMaxRows = True
                            l_dTable = l_dTable.AsEnumerable.Take(l_CacheItem.MaxRows).CopyToDataTable
                        End If
                        l_CacheItem.MasterData = l_dTable

                        ' Added only after the fill succeeds, so a failed query is never cached.
                        Me.CacheItemList.Add(l_CacheItem)

                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SqlExceptions go to Finalise's fifth argument, other exceptions to its
                        ' fourth.
                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        l_CacheItem.Finalise(sParam, _StartTicks, Nothing, ex, Nothing, False)
                    Finally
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
