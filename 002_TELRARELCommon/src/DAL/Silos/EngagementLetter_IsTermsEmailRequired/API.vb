' Reads terms email data for engagement letters through a stored procedure that takes no
' parameters, keeping results in CacheItemList until they expire. Get first sweeps out expired
' items and reuses the freshest remaining item if there is one. Otherwise it fills a new
' DataTable, caps it at MaxRows and adds it to the cache. A failed fetch is returned without being
' cached, and callers learn of a truncated result through the HandleDALIsMaxRows delegate.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.EngagementLetter_IsTermsEmailRequired
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EngagementLetter_IsTermsEmailRequired"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
        Dim CacheItem As New CacheItem
        CacheItem.ProcName = "usp_GetEngagementLetter_IsTermsEmailRequired"
        CacheItem.RootName = "EngagementLetter_IsTermsEmailRequired"
        CacheItem.RootDisplayName = "EngagementLetter_IsTermsEmailRequired"
        Dim User As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime() = Date.Now

        Try
            'Remove all items which have expired from the cache.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' With no parameters every cached item fits, so the one with the latest expiry is
            ' taken; an empty list leaves the new CacheItem with no MasterData.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                CacheItem = item
                Exit For
            Next

            If CacheItem.MasterData Is Nothing Then
                'CacheItem does not exist so go get the data
                CacheItem.CacheItemID = Date.Now.Ticks
                CacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetEngagementLetter_IsTermsEmailRequired)
                CacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetEngagementLetter_IsTermsEmailRequired)
                CacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetEngagementLetter_IsTermsEmailRequired)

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
                    ' With MaxRows 500 and 730 rows returned, only the first 500 are kept and
                    ' IsMaxRows is set. A MaxRows of 0 makes CopyToDataTable throw on the empty
                    ' sequence, and the general catch records that.
                    If RowCount > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        masterData = masterData.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                    End If

                    CacheItem.MasterData = masterData
                    ' Only reached when the fill succeeded, so a failed fetch does not enter the
                    ' cache.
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

                ' Returning here skips the max rows handler for a failed fetch.
                If Not CacheItem.Success Then
                    Return CacheItem
                End If
            End If

            If CacheItem.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If

            Return CacheItem

        Finally
            ' Runs for cache hits too, although the hourglass is only shown on a fetch.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
