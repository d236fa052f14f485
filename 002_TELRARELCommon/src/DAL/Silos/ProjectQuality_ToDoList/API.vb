' Fetches the quality to-do list, optionally filtered to one team member, through a cached call to
' usp_GetProjectQuality_ToDoList. Get first prunes expired entries from CacheItemList. It then
' reuses the latest-expiring entry whose QualityTeamMemberUID matches. Only when none matches does
' it query with the constructor's credentials, cap the rows and add the new entry to the cache.
' RENNONOR hooks wrap the query with the hourglass and receive truncated results, and CacheExists
' reports whether an entry ID is still held.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.ProjectQuality_ToDoList
Public Class API

#Region " Private Instance Fields "
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Constructors "
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Entries are added only after MasterData is set, so any entry found here carries data.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectQuality_ToDoList"
#End Region

#Region " Indexers "
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; IDs come from Date.Now.Ticks at
            ' creation.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Functions "

    Public Function [Get](Optional ByVal QualityTeamMemberUID As Integer? = Nothing) As CacheItem

        Dim CI As New CacheItem(QualityTeamMemberUID) With {
            .ProcName = "usp_GetProjectQuality_ToDoList",
            .RootName = "ProjectQuality_ToDoList",
            .RootDisplayName = "ProjectQuality_ToDoList"
        }

        Dim error_msg As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'remove expired items from cache
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, and the default queue backing takes from the front
                ' and re-adds at the back, so each entry is checked once and only unexpired ones
                ' return.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'return valid cache item from cache
            For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                ' Both branches reuse an entry only when its UID matches, so a truncated result is
                ' served like a full one; the descending expiry order picks the longest-lived
                ' match.
                If item.IsMaxRows = True Then
                    If Not GeneralHelpers.ExactMatch(item.QualityTeamMemberUID, QualityTeamMemberUID) Then
                        Continue For
                    End If
                    CI = item
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(item.QualityTeamMemberUID, QualityTeamMemberUID) Then
                        CI = item
                        Exit For
                    End If
                End If
            Next

            'create cache
            If CI.MasterData Is Nothing Then

                CI.CacheItemID = Date.Now.Ticks
                CI.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_ToDoList)
                CI.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_ToDoList)
                CI.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_ToDoList)

                Dim conn As New Connection
                Dim sqa As New SqlDataAdapter
                Dim tbl As New DataTable

                Dim startTicks = Date.Now.Ticks
                ' SQLParameters builds a new list on each read, so the stored parameters and the
                ' command's are separate objects, as a SqlParameter may belong to only one
                ' collection.
                CI.Parameters = CI.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CI.QueryTimeout,
                        .CommandText = CI.ProcName
                    }

                    cmd.Parameters.AddRange(CI.SQLParameters.ToArray)
                    sqa.SelectCommand = cmd
                    tbl.BeginLoadData()
                    sqa.Fill(tbl)
                    tbl.EndLoadData()

                    Dim sqlRows As Integer = tbl.Rows.Count
                    ' With MaxRows 500 and 750 rows returned, the first 500 are kept and IsMaxRows
                    ' is set; a MaxRows of 0 makes CopyToDataTable throw on the empty sequence,
                    ' reaching the general handler.
                    If sqlRows > CI.MaxRows Then
                        CI.IsMaxRows = True
                        tbl = (From row In tbl.AsEnumerable Take CI.MaxRows).CopyToDataTable
                    End If

                    CI.MasterData = tbl
                    CacheItemList.Add(CI)
                    CI.Finalise(error_msg, startTicks, Nothing, Nothing, Nothing, False)

                Catch Exp As SqlException

                    CI.Finalise(error_msg, startTicks, Nothing, Nothing, Exp, False)

                Catch Exp As Exception

                    CI.Finalise(error_msg, startTicks, Nothing, Exp, Nothing, False)

                Finally

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqa.Dispose()

                End Try

                ' A failed query returns an item that was never cached and skips the max-rows
                ' hook.
                If Not CI.Success Then Return CI

            End If

            ' Also runs on cache hits, so the hook fires every time a truncated result is served.
            If CI.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CI)

            Return CI

        Finally
            ' Runs even on cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
