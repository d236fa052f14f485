Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.DBUserRole
''' <summary>
''' Serves DBUserRole from an in-memory cache and runs its stored procedure only when no cached item can answer the request.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Every Get on this instance shares this list, and Friend lets other code in the assembly
    ''' reach it. The sweep in Get takes items from the front and re-adds survivors at the back, so
    ''' their order is kept.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRole"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. IDs are the tick counts taken when each
    ''' item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Matches are counted rather than tested with Any, so an ID held by two items reports
            ' False. Two loads in the same tick would produce such a pair.
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' IsActive reaches only the CacheItem constructor and ApplyLinq. It plays no part in choosing
    ''' a cached item or in the procedure call, so every IsActive value is served from the same
    ''' cached table.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

        Dim result As New CacheItem(IsActive)
        result.ProcName = "usp_Permissions_GetDBUserRole"
        result.RootName = "DBUserRole"
        result.RootDisplayName = "DBUserRole"

        Dim securityUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Expired items are removed before the lookup.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop bound is read once, so each item present at the start is examined once.
                ' With three items of which one has expired, three TryTake calls leave two items
                ' re-added. An item whose expiry equals Now counts as expired.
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

            ' Items enter the cache only after MasterData is assigned, so a hit always skips this
            ' branch. The database is queried only when the search found nothing.
            If result.MasterData Is Nothing Then

                result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up for this procedure and stored
                ' on the item, so a cached item keeps the values it was loaded with.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_GetDBUserRole)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_Permissions_GetDBUserRole)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_Permissions_GetDBUserRole)
                Dim cn As New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim enterDateTime = Date.Now.Ticks
                ' SQLParameters builds a new list on each read, so the list recorded here and the
                ' one added to the command are separate objects. In this silo both are empty.
                result.Parameters = result.SQLParameters
                Try
                    ' The hourglass is shown only on the database path. The matching Hide is in
                    ' the outer Finally, so Hide also runs on cache hits where nothing was shown.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not cn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = result.QueryTimeout
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill adds rows. EndLoadData restores them and can raise a
                    ' ConstraintException, which the general Catch handles.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' IsMaxRows becomes True. With MaxRows 0 and any rows, Take yields nothing and
                    ' CopyToDataTable throws, so the load fails and nothing is cached.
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
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try
                ' On failure the result is returned as it is. ApplyLinq is skipped because it
                ' copies MasterData, which a failed load may not have set.
                If Not result.Success Then
                    Return result
                End If
            End If

            ' This check runs on hits as well as fresh loads, so the handler fires every time a
            ' truncated item is served. ApplyLinq below copies the whole table and sets only
            ' IsActive on the returned item; it removes no rows.
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' The caller receives a new CacheItem with its own table, filtered to the requested
            ' values.
            Return result.ApplyLinq(IsActive)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#Region "Save"

    ''' <summary>
    ''' Saves one user role and returns its UserRoleID; the role caches are cleared on every
    ''' outcome, as in the sibling Saves.
    ''' </summary>
    Public Function Save(UserRoleID As Integer?, UserRoleName As String, IsClient As Boolean, Optional UserRoleTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult

        ' The same list is stored on the ProcResult and added to the command. After execution,
        ' result.Parameters therefore shows the value the procedure wrote back.
        Dim parameters As New List(Of SqlParameter)
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' InputOutput so the procedure can write the saved row's ID back into this parameter.
            parameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleID))
            parameters.Add(ParameterHelper.CreateParameter("UserRoleName", SqlDbType.VarChar, ParameterDirection.Input, UserRoleName))
            ' UserRoleTypeID and WebUID are optional and are passed to CreateParameter as given,
            ' Nothing included.
            parameters.Add(ParameterHelper.CreateParameter("UserRoleTypeID", SqlDbType.Int, ParameterDirection.Input, UserRoleTypeID))
            parameters.Add(ParameterHelper.CreateParameter("IsClient", SqlDbType.Bit, ParameterDirection.Input, IsClient))
            parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            Dim result As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUserRole",
                                               .RootName = "DBUserRole",
                                               .Parameters = parameters,
                                               .ProcType = Enums.ProcType.SAVE}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection()
            Dim enterDateTime = Date.Now.Ticks
            Try
                If Not cn.OpenConn(_appDbCredentials.Server,
                                   _appDbCredentials.Database,
                                   _appDbCredentials.UserName,
                                   _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = cn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_SaveDBUserRole),
                                                .CommandText = result.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                ' The row count from ExecuteNonQuery is discarded. Success depends only on no
                ' exception being raised and on the ID check that follows.
                cmd.ExecuteNonQuery()
                ' A null output means no ID came back. This is treated as a failure, not as a
                ' success with an empty ReturnValue.
                If cmd.Parameters("@UserRoleID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for UserRoleID")
                End If
                result.ReturnValue = cmd.Parameters("@UserRoleID").Value
                result.Finalise(Nothing, enterDateTime)
            Catch sqlException As SqlException
                result.Finalise(Nothing, enterDateTime, Nothing, Nothing, sqlException)
            Catch ex As Exception
                result.Finalise(Nothing, enterDateTime, Nothing, ex)
            Finally
                ' This runs in Finally, so the related caches are expired after successes, SQL
                ' errors and other failures alike, and before the connection closes.
                CacheExpiry.ExpireSaveRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes one user role; the role caches are cleared on every outcome, as in the sibling Deletes.
    ''' </summary>
    Public Function Delete(UserRoleID As Integer?) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' The parameter is input only, so Delete reads nothing back and never sets ReturnValue
            ' on its result.
            parameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Dim result As New ProcResult With {.ProcName = "usp_Permissions_DeleteDBUserRole",
                                               .RootName = "DBUserRole",
                                               .Parameters = parameters,
                                               .ProcType = Enums.ProcType.DELETE}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim cn As New Connection()
            Dim enterDateTime = Date.Now.Ticks
            Try
                If Not cn.OpenConn(_appDbCredentials.Server,
                                   _appDbCredentials.Database,
                                   _appDbCredentials.UserName,
                                   _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = cn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_DeleteDBUserRole),
                                                .CommandText = result.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                ' Rows affected are not checked. A UserRoleID with no matching row still counts as
                ' success unless the procedure raises an error.
                cmd.ExecuteNonQuery()
                result.Finalise(Nothing, enterDateTime)
            Catch sqlException As SqlException
                result.Finalise(Nothing, enterDateTime, Nothing, Nothing, sqlException)
            Catch ex As Exception
                result.Finalise(Nothing, enterDateTime, Nothing, ex)
            Finally
                ' The delete-related caches are expired in Finally, so they are cleared even when
                ' the delete failed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
