' Reads the engagement letter list through a stored procedure, filtered by up to five optional
' IDs, and caches each result until it expires. Get sweeps out expired items and then looks for a
' cached item that can answer the request. A broader cached result may serve a narrower AdminUID,
' ClientID or TaxContactUID request. Only on a miss does it query the database, cap the rows at
' MaxRows and cache them. A successful path ends in ApplyLinq with those three filters, which
' narrows a broader cached result.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.EngagementLetter_List
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EngagementLetter_List"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
            Optional ByVal AdminUID As Integer? = Nothing,
            Optional ByVal CalendarYear As Integer? = Nothing,
            Optional ByVal ClientID As Integer? = Nothing,
            Optional ByVal FilterEngagementLetterStatusID As Integer? = Nothing,
            Optional ByVal TaxContactUID As Integer? = Nothing) As CacheItem

        ' Built with the request filters for use on a miss; on a hit this object is discarded in
        ' favour of the cached one.
        Dim CacheItem As New CacheItem(AdminUID, CalendarYear, ClientID, FilterEngagementLetterStatusID, TaxContactUID)
        CacheItem.ProcName = "usp_GetEngagementLetter_List"
        CacheItem.RootName = "EngagementLetter_List"
        CacheItem.RootDisplayName = "EngagementLetter_List"
        Dim User As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime() = Date.Now

        Try
            'Remove all items which have expired from the cache.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Latest expiry first, so the freshest matching item wins.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated result may lack rows for any other filter combination, so it is only
                ' reused when all five filters match.
                If item.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.AdminUID, AdminUID) = False _
                        OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.CalendarYear, CalendarYear) = False _
                        OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) = False _
                        OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.FilterEngagementLetterStatusID, FilterEngagementLetterStatusID) = False _
                        OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxContactUID, TaxContactUID) = False Then
                        Continue For
                    End If

                    CacheItem = item
                    Exit For
                End If

                ' An untruncated item with no AdminUID, ClientID or TaxContactUID can serve any
                ' request for that filter, while CalendarYear and FilterEngagementLetterStatusID
                ' must match as they are. For example, an item whose ClientID is Nothing serves a
                ' request for ClientID 42 when the other filters fit, and ApplyLinq later receives
                ' 42.
                If Not item.AdminUID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AdminUID, AdminUID) = True Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.CalendarYear, CalendarYear) = True Then
                        If Not item.ClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) = True Then
                            If Common.Helpers.GeneralHelpers.ExactMatch(item.FilterEngagementLetterStatusID, FilterEngagementLetterStatusID) = True Then
                                If Not item.TaxContactUID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxContactUID, TaxContactUID) = True Then
                                    CacheItem = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' No match leaves the new CacheItem without MasterData, which triggers the fetch.
            If CacheItem.MasterData Is Nothing Then
                'CacheItem does not exist so go get the data
                CacheItem.CacheItemID = Date.Now.Ticks
                CacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetEngagementLetter_List)
                CacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetEngagementLetter_List)
                CacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetEngagementLetter_List)

                Dim conn As New Connection
                Dim Cmd As SqlCommand
                Dim Da As New SqlDataAdapter
                Dim masterData As New DataTable
                Dim StartTicks As Long = Date.Now.Ticks

                CacheItem.Parameters = CacheItem.SQLParameters

                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    Cmd = New SqlCommand
                    Cmd.Connection = conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = CacheItem.QueryTimeout
                    Cmd.CommandText = CacheItem.ProcName
                    Cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    Da.SelectCommand = Cmd
                    masterData.BeginLoadData()
                    Da.Fill(masterData)
                    masterData.EndLoadData()

                    Dim RowCount As Integer = masterData.Rows.Count
                    ' With MaxRows 200 and 350 rows returned, the first 200 are kept and IsMaxRows
                    ' is set, which later limits reuse to exact filter matches.
                    If RowCount > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        masterData = masterData.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                    End If

                    CacheItem.MasterData = masterData
                    CacheItemList.Add(CacheItem)

                    CacheItem.Finalise(User, StartTicks)

                Catch ex As SqlException
                    CacheItem.Finalise(User, StartTicks, , , ex)

                Catch ex As Exception
                    CacheItem.Finalise(User, StartTicks, , ex)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    Da.Dispose()
                End Try

                ' A failed fetch is returned as it is, without the max rows handler or ApplyLinq.
                If Not CacheItem.Success Then
                    Return CacheItem
                End If
            End If

            If CacheItem.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If

            ' Narrows the cached rows by the three filters a broader item may not have applied;
            ' CalendarYear and the status filter need no narrowing because the match required them
            ' to be equal.
            Return CacheItem.ApplyLinq(AdminUID, ClientID, TaxContactUID)

        Finally
            ' Hides the hourglass on every exit, including cache hits where it was never shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
