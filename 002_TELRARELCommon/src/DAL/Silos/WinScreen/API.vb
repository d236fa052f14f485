' Reads, saves and deletes WinScreen rows through stored procedures, and keeps read results in an
' in-memory list of CacheItem entries. Get checks row security and resolves the caller's composite
' username. It then prunes expired entries from the shared CacheItemList and reuses a matching
' entry, or fills a new one from usp_GetWinScreen, caps its rows and adds it to the list.
' ApplyLinq filters the result by QuestionID. Save and Delete run their procedures and expire
' related caches in the Finally of their database step. Each public method sets
' RENNONOR.LastActivityDateTime on entry and invokes HideDALHourGlass on exit.
#If NETSTANDARD Then
Imports Microsoft.Data.SqlClient
#Else
Imports Microsoft.Data.SqlClient
#End If
Imports System.Data
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.WinScreen
    Public Class API

        ''' <summary>
        ''' Credentials supplied at construction; every OpenConn call in Get, Save and Delete uses
        ''' them.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by all Get calls on this instance. Items are taken out and added back during
        ''' pruning, so the list is rebuilt on every Get.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        ''' <summary>
        ''' True only when exactly one cached item carries the given id. Ids are the Date.Now.Ticks
        ''' value stamped when an item is filled.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        Friend Property CacheName As String = "WinScreen"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional QuestionID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            ' A fresh item is treated as a cache miss further down, because that check looks at
            ' MasterData still being Nothing.
            Dim cacheResult As New CacheItem(QuestionID)
            cacheResult.ProcName = "usp_GetWinScreen"
            cacheResult.RootName = "WinScreen"
            cacheResult.RootDisplayName = "WinScreen"
            Dim compositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' With row security on and no WebUID, the method returns a finalised item at once,
                ' without touching the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheResult
                End If

                If WebUID.HasValue Then
                    ' A failed security lookup ends the call early with that lookup's extended
                    ' error message.
                    Dim SecurityResult = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                    If Not SecurityResult.Success Then
                        cacheResult.Finalise(compositeUsername, Nothing, SecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheResult
                    Else
                        ' The first row's composite username is passed to every later Finalise
                        ' call in this method.
                        compositeUsername = SecurityResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If
                ' The loop runs as many times as there were items at the start. Each pass takes
                ' one item and adds it back only if it has not expired. Example: with three items,
                ' one of them expired, two remain afterwards. A failed TryTake simply skips that
                ' pass.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Entries with the latest expiry are checked first, so the freshest suitable entry
                ' wins.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A truncated item holds only part of the rows, so it is reused only when its
                    ' QuestionID matches the request exactly.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) Then Continue For

                        cacheResult = item
                        Exit For
                    Else
                        ' A full item cached without a QuestionID can serve any request, because
                        ' ApplyLinq narrows it afterwards. For example, a cached unfiltered list
                        ' answers a request for QuestionID 5.
                        If Not item.QuestionID.HasValue OrElse GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) Then

                            cacheResult = item
                            Exit For
                        End If
                    End If
                Next

                If cacheResult.MasterData Is Nothing Then
                    ' The fill time in ticks becomes the id that CacheExists looks up.
                    cacheResult.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap all come from the settings for the
                    ' usp_GetWinScreen queue.
                    cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(MessageQueues.WinScreen.DBQueueID.usp_GetWinScreen)
                    cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(MessageQueues.WinScreen.DBQueueID.usp_GetWinScreen)
                    cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(MessageQueues.WinScreen.DBQueueID.usp_GetWinScreen)
                    Dim connection = New Connection
                    Dim sqlCommand As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dtRaw = New DataTable
                    Dim startedAt = Date.Now.Ticks
                    cacheResult.Parameters = cacheResult.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If
                        sqlCommand = New SqlCommand With {.Connection = connection.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = cacheResult.QueryTimeout,
                                        .CommandText = cacheResult.ProcName}
                        sqlCommand.Parameters.AddRange(cacheResult.SQLParameters.ToArray())
                        da.SelectCommand = sqlCommand
                        ' BeginLoadData and EndLoadData wrap the Fill, so the rows are loaded in
                        ' one batch.
                        dtRaw.BeginLoadData()
                        da.Fill(dtRaw)
                        dtRaw.EndLoadData()
                        Dim RowCount As Integer = dtRaw.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes true
                        ' and only the first 500 rows are kept.
                        If RowCount > cacheResult.MaxRows Then
                            cacheResult.IsMaxRows = True
                            dtRaw = dtRaw.AsEnumerable().Take(cacheResult.MaxRows.Value).CopyToDataTable()
                        End If
                        cacheResult.MasterData = dtRaw
                        ' The item joins the cache only after a successful fill. A failed query
                        ' leaves the list unchanged.
                        CacheItemList.Add(cacheResult)
                        cacheResult.Finalise(compositeUsername, startedAt)
                    Catch ex As SqlException
                        cacheResult.Finalise(compositeUsername, startedAt, sqlEx:=ex)
                    Catch ex As Exception
                        cacheResult.Finalise(compositeUsername, startedAt, ex:=ex)
                    Finally
                        ' The connection and adapter are released whether the fill succeeded or
                        ' threw.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch is returned as is, without ApplyLinq or the max-rows handler.
                    If Not cacheResult.Success Then
                        Return cacheResult
                    End If
                End If
                ' The handler runs for truncated items, whether they were just fetched or taken
                ' from the cache.
                If cacheResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
                Return cacheResult.ApplyLinq(QuestionID)
            Finally
                ' This runs on every exit, including the early returns before any hourglass was
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


        Public Function [Save](Caption As String, QuestionID As Integer?, ScreenName As String, SortOrder As Integer?, ByVal WinScreenID As Integer?) As ProcResult
            Dim cacheResult As ProcResult
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim CompositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("Caption", SqlDbType.VarChar, ParameterDirection.Input, Caption))
                parameters.Add(ParameterHelper.CreateParameter("QuestionID", SqlDbType.Int, ParameterDirection.Input, QuestionID))
                parameters.Add(ParameterHelper.CreateParameter("ScreenName", SqlDbType.VarChar, ParameterDirection.Input, ScreenName))
                parameters.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
                ' WinScreenID is sent in both directions, and its output value becomes ReturnValue
                ' below.
                parameters.Add(ParameterHelper.CreateParameter("WinScreenID", SqlDbType.Int, ParameterDirection.InputOutput, WinScreenID))
                cacheResult = New ProcResult() With {.ProcName = "usp_SaveWinScreen", .RootName = "WinScreen", .Parameters = parameters, .ProcType = ProcType.SAVE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection = New Connection
                Dim sqlCommand As SqlCommand
                Dim startedAt = Date.Now.Ticks

                Try
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    sqlCommand = New SqlCommand With {.Connection = connection.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(MessageQueues.WinScreen.DBQueueID.usp_SaveWinScreen),
                                    .CommandText = cacheResult.ProcName}
                    sqlCommand.Parameters.AddRange(parameters.ToArray())
                    sqlCommand.ExecuteNonQuery()
                    ' A DBNull output is turned into an exception, so the generic handler
                    ' finalises the result as a failure.
                    If sqlCommand.Parameters("@WinScreenID").Value Is DBNull.Value Then Throw New Exception("No value was returned for WinScreenID")
                    cacheResult.ReturnValue = DirectCast(sqlCommand.Parameters("@WinScreenID").Value, Integer?)
                    ' Outside the web context, the queue id of this procedure is recorded through
                    ' DBWebCacheExpiry.Save.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(MessageQueues.WinScreen.DBQueueID.usp_SaveWinScreen)
                    cacheResult.Finalise(CompositeUsername, startedAt)
                Catch sqEx As SqlException

                    ' The third Finalise argument is left out, and the SQL error is passed by
                    ' name.
                    cacheResult.Finalise(CompositeUsername, startedAt, , sqlEx:=sqEx)
                Catch ex As Exception

                    cacheResult.Finalise(CompositeUsername, startedAt, , ex)
                Finally
                    ' Related caches are expired whether the procedure succeeded or failed, and
                    ' before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try

                Return cacheResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Public Function [Delete](WinScreenID As Integer?) As ProcResult
            Dim cacheResult As ProcResult
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim CompositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("WinScreenID", SqlDbType.Int, ParameterDirection.Input, WinScreenID))
                ' Built before the hourglass is shown. Delete carries no return value, unlike
                ' Save.
                cacheResult = New ProcResult() With {.ProcName = "usp_DeleteWinScreen", .RootName = "WinScreen", .Parameters = parameters, .ProcType = ProcType.DELETE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection = New Connection
                Dim sqlCommand As SqlCommand
                Dim startedAt = Date.Now.Ticks

                Try
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    sqlCommand = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(MessageQueues.WinScreen.DBQueueID.usp_DeleteWinScreen), .CommandText = cacheResult.ProcName}
                    sqlCommand.Parameters.AddRange(parameters.ToArray())
                    sqlCommand.ExecuteNonQuery()
                    ' As in Save, only non-web callers record the expiry for this procedure's
                    ' queue id.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(MessageQueues.WinScreen.DBQueueID.usp_DeleteWinScreen)
                    cacheResult.Finalise(CompositeUsername, startedAt)
                Catch sqEx As SqlException
                    cacheResult.Finalise(CompositeUsername, startedAt, , sqlEx:=sqEx)
                Catch ex As Exception
                    cacheResult.Finalise(CompositeUsername, startedAt, , ex)
                Finally
                    ' Delete-related caches are expired on both success and failure.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try

                Return cacheResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
