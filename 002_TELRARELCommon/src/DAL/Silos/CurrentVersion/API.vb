' Reads and saves the system's current version through stored procedures and keeps fetched results
' in an in-memory cache. Get takes no keys, so after dropping expired entries it reuses whichever
' cached entry expires last. It queries usp_System_GetCurrentVersion only when no entry remains.
' Save runs usp_System_SaveCurrentVersion, returns the MajorVersion output in a ProcResult and
' calls CacheExpiry.ExpireSaveRelatedCache in a Finally block. Neither method passes a username,
' so compositeUsername stays Nothing in every Finalise call.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CurrentVersion
Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared cache for Get. A successful fetch adds an entry, and a later call removes it once it
    ''' is found expired.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        CacheName = "CurrentVersion"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has the given id, so no match and duplicates both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Dim lst As Integer = (From item In CacheItemList Where item.CacheItemID = id).Count
            Return lst = 1
        End Get
    End Property

#Region "GET"
    Public Function [Get]() As CacheItem

        Dim ret As New CacheItem()
        ret.ProcName = "usp_System_GetCurrentVersion"
        ret.RootName = "CurrentVersion"
        ret.RootDisplayName = "CurrentVersion"
        Dim compositeUsername As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Each entry present at the start is taken once and re-added only if still unexpired.
            ' The count is fixed first because re-added items go back into the same collection.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            ' Any live entry can serve the request because there are no keys to match.
            For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                ret = item
                Exit For ' only taking the first one, which is the one with the latest expiry date
            Next
            ' Nothing here means the loop found no entry, so ret is still the new item and is
            ' filled from the database.
            If ret.MasterData Is Nothing Then
                ret.CacheItemID = DateTime.Now.Ticks
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
                Dim connObject As New TELRAREL.Common.DAL.Framework.Connection
                Dim command As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ret.Parameters = ret.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If connObject.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(connObject.ConnectionError)
                    Else
                        command = New SqlClient.SqlCommand
                        command.Connection = connObject.Conn
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = ret.QueryTimeout
                        command.CommandText = ret.ProcName
                        command.Parameters.AddRange(ret.SQLParameters.ToArray)
                        da.SelectCommand = command
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount As Integer = dt.Rows.Count
                        ' Rows past MaxRows are cut off and IsMaxRows is set. With MaxRows 1 and 3
                        ' rows returned, only the first row is kept.
                        If rowCount > ret.MaxRows Then
                            ret.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
                        End If
                        ret.MasterData = dt
                        ' Cached before Finalise and reached only after a successful fill.
                        CacheItemList.Add(ret)
                        ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                    End If
                Catch ex As SqlClient.SqlException
                    ' Errors are recorded on ret rather than rethrown, and SQL and other
                    ' exceptions use separate Finalise arguments.
                    ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ret.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    connObject?.CloseConn()
                    connObject.Dispose()
                    da.Dispose()
                End Try
                ' A failed fetch returns here without calling the max-rows handler.
                If Not ret.Success Then Return ret
            End If
            If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            ' The cached instance itself is returned, so callers share its MasterData with the
            ' cache.
            Return ret
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' Runs the save procedure and reports database errors through the returned ProcResult instead
    ''' of throwing them.
    ''' </summary>
    Public Function Save(BuildVersion As Integer?, MajorVersion As Integer?, MinorVersion As Integer?) As TELRAREL.Common.DAL.Framework.ProcResult
        Dim paramList As New List(Of SqlClient.SqlParameter)
        Dim compositeUsername As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            paramList.Add(ParameterHelper.CreateParameter("BuildVersion", SqlDbType.Int, ParameterDirection.Input, BuildVersion))
            ' MajorVersion is sent as InputOutput so the procedure can hand a value back after
            ' execution.
            paramList.Add(ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.InputOutput, MajorVersion))
            paramList.Add(ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, MinorVersion))
            Dim ret As New TELRAREL.Common.DAL.Framework.ProcResult() With {.ProcName = "usp_System_SaveCurrentVersion", .RootName = "CurrentVersion", .Parameters = paramList, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim connObject As New TELRAREL.Common.DAL.Framework.Connection
            Dim command As SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try

                If connObject.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(connObject.ConnectionError)
                Else
                    command = New SqlClient.SqlCommand
                    command.Connection = connObject.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the data layer's per-procedure settings, the same way
                    ' Get sets its query timeout.
                    command.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveCurrentVersion)
                    command.CommandText = ret.ProcName
                    command.Parameters.AddRange(paramList.ToArray())
                    command.ExecuteNonQuery()
                    ' A DBNull output counts as a failure. The exception is caught below and
                    ' recorded on ret.
                    If command.Parameters("@MajorVersion").Value Is System.DBNull.Value Then
                        Throw New Exception("No value was returned for MajorVersion")
                    End If
                    ' ReturnValue carries the MajorVersion value written back by the procedure.
                    ret.ReturnValue = command.Parameters("@MajorVersion").Value

                    ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                End If
            Catch ex As SqlClient.SqlException
                ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ret.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' ExpireSaveRelatedCache is called whether the save succeeded or failed, and
                ' before the connection closes.
                CacheExpiry.ExpireSaveRelatedCache()
                connObject?.CloseConn()
                connObject.Dispose()
            End Try
            Return ret
        Finally
            ' Hides the hourglass shown before the connection attempt, on every exit.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace
