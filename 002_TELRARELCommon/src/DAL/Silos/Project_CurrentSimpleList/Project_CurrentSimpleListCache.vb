' Returns the current project list for a client from an in-memory cache, and calls
' usp_GetProject_CurrentSimpleList only when no live cached entry has the same ClientID. API.Get
' first drops expired entries from the shared CacheItemList and then searches the rest. On a miss
' it reads the timeout, expiry and row-limit settings from RENNONOR.DataLayer, fills a DataTable,
' caps it at MaxRows and adds the new CacheItem to the list. CacheItem holds the ClientID filter
' and turns it into the procedure's parameters.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_CurrentSimpleList

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing is a valid filter value here: it goes to ParameterHelper.CreateParameter unchanged
    ''' and takes part in cache lookups like any other ClientID.
    ''' </summary>
    Public Property ClientID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so Get reads it once to record Parameters and again to fill
    ''' the command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientID As Integer?)
        Me.ClientID = ClientID
    End Sub
End Class

Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public PROJECTID As String = "PROJECTID"
End Module

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' This list is shared by all calls on one API instance, and Get prunes it and adds to it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_CurrentSimpleList"
    ''' <summary>
    ''' True only when exactly one entry has the ID. IDs come from Date.Now.Ticks when an entry is
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From row In CacheItemList Where row.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

        Dim ret As CacheItem = New CacheItem(ClientID)
        ret.ProcName = "usp_GetProject_CurrentSimpleList"
        ret.RootName = "Project_CurrentSimpleList"
        ret.RootDisplayName = "Project_CurrentSimpleList"
        Dim errMessage As String = Nothing
        ' Set on every call, whether or not the cache is hit.
        RENNONOR.LastActivityDateTime = Now
        Try
            ' Takes each entry out once and re-adds only unexpired ones. With 3 entries, one of
            ' them expired, the loop runs 3 times and leaves 2. The default queue store sends
            ' re-added entries to the back.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next
            ' The latest-expiring entry is tried first, so the newest match wins. Both branches
            ' apply the same test, so truncated entries match like complete ones.
            For Each item In (From row In CacheItemList Order By row.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        ret = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        ret = item
                        Exit For
                    End If
                End If
            Next
            ' MasterData that is still empty means no cached entry matched. Entries join the list
            ' only after MasterData is set.
            If ret.MasterData Is Nothing Then
                ret.CacheItemID = Date.Now.Ticks
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_CurrentSimpleList)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_CurrentSimpleList)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_CurrentSimpleList)
                Dim conn As New Connection
                Dim sqlCmd As SqlCommand
                Dim sqlAdp As New SqlDataAdapter
                Dim dta As New DataTable
                Dim entryTime As Long
                entryTime = Date.Now.Ticks
                ret.Parameters = ret.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A False return from OpenConn is thrown as an exception so that it reaches
                    ' Finalise through the same catch blocks as query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        sqlCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ret.QueryTimeout,
                            .CommandText = ret.ProcName
                        }
                        sqlCmd.Parameters.AddRange(ret.SQLParameters.ToArray)
                        sqlAdp.SelectCommand = sqlCmd
                        dta.BeginLoadData()
                        sqlAdp.Fill(dta)
                        dta.EndLoadData()
                        Dim tmpCount As Integer = dta.Rows.Count
                        Dim tmpMaxRows = ret.MaxRows
                        ' With MaxRows 500, a 620-row result is cut to its first 500 rows and
                        ' flagged IsMaxRows. A 500-row result is not flagged, and no MaxRows means
                        ' no limit.
                        If tmpMaxRows.HasValue AndAlso tmpCount > tmpMaxRows.GetValueOrDefault Then
                            ret.IsMaxRows = True
                            dta = (From row In dta.AsEnumerable Take ret.MaxRows.Value).CopyToDataTable
                        End If
                        ret.MasterData = dta
                        ' The entry is cached before Finalise runs. An exception thrown earlier
                        ' leaves nothing cached.
                        CacheItemList.Add(ret)
                        ret.Finalise(errMessage, entryTime, Nothing, Nothing, Nothing, False)
                    End If
                Catch sqlExc As SqlException
                    ret.Finalise(errMessage, entryTime, Nothing, Nothing, sqlExc, False)
                Catch exc As Exception
                    ret.Finalise(errMessage, entryTime, Nothing, exc, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlAdp.Dispose()
                End Try
                ' A failed load returns at once, without the max-rows handler.
                If Not ret.Success Then
                    Return ret
                End If
            End If
            ' Also runs on cache hits, because a truncated entry keeps IsMaxRows.
            If ret.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            End If
            Return ret
        Finally
            ' Runs on every exit, including cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
