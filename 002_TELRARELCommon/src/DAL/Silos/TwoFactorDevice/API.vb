' Fetches two-factor device rows from a permissions stored procedure and keeps them in a
' per-instance, in-memory cache keyed by DBUserID and DeviceName. API.Get checks row security and
' the caller's database user first. It then sweeps expired entries and looks for a matching cached
' entry; on a miss it runs the procedure, caps the rows at MaxRows and caches the result. Unlike
' the other silo, no filtering step follows, so the item returned is the cached object itself.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.ClientWebValidation
Imports TELRAREL.Common.BO
Imports Microsoft.Data.SqlClient
Imports System.Data
Namespace DAL.Silos.TwoFactorDevice
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe bag of cached results shared by every call on this API instance; Get removes
        ''' expired items from it and adds new loads.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TwoFactorDevice"


        ''' <summary>
        ''' True only when exactly one cached item has this id, the tick count taken at load time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly queried result; database and lookup failures are reported
        ''' through Finalise on the returned item rather than thrown.
        ''' </summary>
        Public Function [Get]( _
            Optional ByVal DBUserID As System.Nullable(Of System.Int32) = Nothing, _
            Optional ByVal DeviceName As System.String = Nothing, _
            Optional ByVal WebUID As System.Nullable(Of System.Int32) = Nothing _
        ) As CacheItem

            Dim currentItem As New CacheItem(DBUserID, DeviceName)
            currentItem.ProcName = "usp_Permissions_GetTwoFactorDevice"
            currentItem.RootName = "TwoFactorDevice"
            currentItem.RootDisplayName = "TwoFactorDevice"


            Dim compositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now()
            Try

                'check row security
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on, a call lacking WebUID returns an item with no data and
                    ' runs no query.
                    currentItem.Finalise(, , , , , True)
                    Return currentItem
                End If

                'Check user permissions
                'dont return anything if not permitted to read data from this procedure
                If WebUID.HasValue Then
                    ' A failed user lookup ends the call with that lookup's extended error
                    ' message; on success, the first row supplies the composite username.
                    Dim DBUserItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not DBUserItem.Success Then
                        currentItem.Finalise(compositeUsername, , DBUserItem.ExtendedErrorMessage, , , False)
                        Return currentItem
                    End If
                    compositeUsername = DBUserItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'remove expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each item present when Count was read is taken once and re-added only if its
                    ' expiry is still in the future; for example, 4 items with 2 expired leave 2.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'find item if it exists in the list
                For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                    ' Truncated results are missing rows, so they are reused only on an exact
                    ' match of both keys.
                    If item.IsMaxRows Then
                        If ExactMatch(item.DBUserID, DBUserID) _
                            AndAlso ExactMatch(item.DeviceName, DeviceName) Then
                            currentItem = item
                            Exit For
                        End If
                    ElseIf ExactMatch(item.DBUserID, DBUserID) _
                            AndAlso item.DeviceName = DeviceName Then
                        currentItem = item
                        Exit For

                    End If
                Next


                'add to list if not found cache for it
                If currentItem.MasterData Is Nothing Then

                    currentItem.CacheItemID = Date.Now.Ticks
                    currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
                    currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
                    currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)


                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter

                    Dim ds As New DataTable
                    Dim timeProcess As Long = Date.Now.Ticks

                    ' copy client parameters
                    currentItem.Parameters = currentItem.SQLParameters
                    Try
                        If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                            RENNONOR.ShowDALHourGlass.Invoke()
                        End If
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = currentItem.QueryTimeout,
                            .CommandText = currentItem.ProcName}
                        cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray())

                        sqlAdaptor.SelectCommand = cmd
                        ds.BeginLoadData()
                        sqlAdaptor.Fill(ds)
                        ds.EndLoadData()

                        Dim rowCount = ds.Rows.Count
                        ' If the procedure returns more than MaxRows rows, for example 1200
                        ' against a cap of 1000, only the first 1000 are kept and IsMaxRows is
                        ' set.
                        If rowCount > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            ds = ds.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()
                        End If

                        currentItem.MasterData = ds
                        ' The item is added to the cache only after a successful fill; exceptions
                        ' jump past this line.
                        Me.CacheItemList.Add(currentItem)
                        currentItem.Finalise(compositeUsername, timeProcess)
                    Catch sqlEx As SqlException
                        currentItem.Finalise(compositeUsername, timeProcess, , , sqlEx)
                    Catch ex As System.Exception
                        currentItem.Finalise(compositeUsername, timeProcess, , ex)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdaptor.Dispose()
                    End Try

                    'return error if query failed
                    If Not currentItem.Success Then
                        Return currentItem
                    End If
                End If

                ' The handler fires whenever a truncated result is returned, whether it was cached
                ' or just loaded.
                If currentItem.IsMaxRows Then
                    If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then RENNONOR.HandleDALIsMaxRows.Invoke(currentItem)
                End If

                ' Returns the cached object itself, so the caller and later cache hits share the
                ' same MasterData table.
                Return currentItem

            Finally
                ' Runs on every exit from Get, including the early returns, so the hourglass shown
                ' before the query is always hidden.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try


        End Function

    End Class
    Public Class CacheExpiry


    End Class
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property DBUserID As System.Nullable(Of System.Int32)
        Public Property DeviceName As System.String


        ''' <summary>
        ''' Builds a new list on each read from the current DBUserID and DeviceName values.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim rVal As New List(Of SqlParameter) From
                {ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID),
                ParameterHelper.CreateParameter("DeviceName", SqlDbType.VarChar, ParameterDirection.Input, DeviceName)}
                Return rVal
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim rVal As New List(Of SqlParameter)
                rVal.AddRange(SQLParameters)
                Return rVal
            End Get
        End Property

        Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Sets the two cache keys, which also become the stored procedure's inputs.
        ''' </summary>
        Sub New(
                ByVal DBUserID As System.Nullable(Of System.Int32),
                ByVal DeviceName As System.String
            )
            MyBase.New
            Me.DBUserID = DBUserID
            Me.DeviceName = DeviceName
        End Sub

    End Class
    ''' <summary>
    ''' Column names used to read fields from the returned DataTable rows.
    ''' </summary>
    Public Module Fields

        Public DBUSERID As String = "DBUSERID"
        Public DEVICENAME As String = "DEVICENAME"
        Public SESSIONID As String = "SESSIONID"

    End Module
End Namespace
