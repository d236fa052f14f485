' Serves the SQL-timeout list from a cache holding the parameterless result of
' usp_System_GetErrorLog_SQLTimeoutList. It runs the procedure only when no unexpired item is
' cached. Get checks row security and resolves the caller's user name, then sweeps expired
' entries. It either reuses the newest entry or opens a connection, fills and caps a table and
' caches it. It then passes the item through ApplyLinq. The ErrorLog_Overnight and ErrorLog_Retry
' expiry routines clear CacheItemList when those silos change data.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.ErrorLog_SQLTimeoutList
''' <summary>
''' Serves ErrorLog_SQLTimeoutList from an in-memory cache and runs its stored procedure only when no cached item can answer the request.
''' </summary>
Public Class API

    ''' <summary>
    ''' Server, database, user name and password for OpenConn, used only on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ErrorLog_SQLTimeoutList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional WebUID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem()
        result.ProcName = "usp_System_GetErrorLog_SQLTimeoutList"
        result.RootName = "ErrorLog_SQLTimeoutList"
        result.RootDisplayName = "ErrorLog_SQLTimeoutList"

        Dim securityUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Under row security a missing WebUID ends the call at once, finalised with the last
            ' argument True, without cache or database work.
            If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim securityReturn = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityReturn.Success Then
                    ' A failed user lookup returns its extended error message in Finalise and
                    ' stops before the cache sweep.
                    result.Finalise(securityUserName, Nothing, securityReturn.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                securityUserName = securityReturn.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Expired items are removed before the lookup.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop runs Count times as read at the start; expired items are taken and not
                ' returned, while live ones go back at the tail.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items with the latest expiry are tried first, so the most recently loaded match
            ' wins. A truncated item serves only identical parameters.
            For Each item In (From ci In CacheItemList
                                Order By ci.ExpiryDateTime Descending)
                ' The procedure takes no parameters, so every cached item holds all rows and
                ' ApplyLinq filters them.
                result = item
                Exit For
            Next

            ' Still Nothing only on a miss: a new result has no MasterData, and items are added
            ' here only after a fill.
            If result.MasterData Is Nothing Then

                result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up by the DBProcData ID of this
                ' procedure before the connection opens.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_System_GetErrorLog_SQLTimeoutList)
                Dim cn As New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim enterDateTime = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not cn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        ' A failed open is raised as an exception carrying ConnectionError, so it
                        ' reaches the general catch and Finalise like any other failure.
                        Throw New Exception(cn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = result.QueryTimeout
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Example: MaxRows 200 and 260 rows returned keeps the first 200 in a new
                    ' table and sets IsMaxRows.
                    If (dt.Rows.Count > result.MaxRows) Then
                        result.IsMaxRows = True
                        dt = (From row In dt).Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' The item is cached only after the fill succeeds.
                    CacheItemList.Add(result)
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, sqlException, False)
                Catch ex As Exception
                    result.Finalise(securityUserName, enterDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' The connection and adapter are closed and disposed whether the fill
                    ' succeeded or threw.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try
                If Not result.Success Then
                    Return result
                End If
            End If

            If result.IsMaxRows Then
                ' Runs for cache hits as well as fresh loads, since IsMaxRows lives on the cached
                ' item.
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' The value returned is whatever ApplyLinq() yields for the cached or freshly loaded
            ' item.
            Return result.ApplyLinq()
        Finally
            ' Hides the hourglass on every exit, including paths that never showed it.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
