' Serves team holiday records through stored procedures. Get reads them and keeps the results in
' an in-memory list of CacheItem objects that carry expiry times. Save and Delete write through
' usp_SaveTeamHoliday and usp_DeleteTeamHoliday, then call CacheExpiry to expire related cache.
' Each public call stamps Helpers.RENNONOR.LastActivityDateTime, and each database trip first
' shows the DAL hourglass callback, which an outer Finally hides again. Every trip opens its own
' Connection from the constructor's credentials and closes it in a Finally, and database errors
' are recorded by Finalise on the returned result rather than thrown.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.TeamHoliday
    Public Class API

        ''' <summary>
        ''' Holds the server, database, user name and password used by every OpenConn call in this
        ''' class.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Thread-safe list of loaded results for this instance; the purge at the start of Get
        ''' drops the expired ones by taking each item and re-adding it only while it is still live.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamHoliday"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, which Get sets from
        ''' Date.Now.Ticks; zero matches or duplicate matches both give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached result for TeamHolidayID when a live match exists, otherwise loads one
        ''' from usp_GetTeamHoliday and caches it.
        ''' </summary>
        Public Function [Get](Optional TeamHolidayID? As Integer = Nothing) As CacheItem

            ' Starts as a fresh, empty item; it is replaced when a cached match is found and
            ' otherwise becomes the item that gets loaded and cached.
            Dim _cacheItem As New CacheItem(TeamHolidayID) With {.ProcName = "usp_GetTeamHoliday", .RootName = "TeamHoliday", .RootDisplayName = "TeamHoliday"}
            Dim guid As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Purge cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Rotates through the number of items present at the start; each one is taken
                    ' once and put back only if its ExpiryDateTime is still in the future, so
                    ' expired items drop out, and an empty TryTake re-adds nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                'Interrogate cache
                For Each _item As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Items are scanned latest expiry first, so the freshest match wins; whether
                    ' or not an item was truncated by MaxRows, it is used only when its
                    ' TeamHolidayID exactly matches the requested one.
                    If _item.IsMaxRows Then
                        If Not Helpers.GeneralHelpers.ExactMatch(_item.TeamHolidayID, TeamHolidayID) Then Continue For
                        _cacheItem = _item
                        Exit For
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(_item.TeamHolidayID, TeamHolidayID) Then
                            _cacheItem = _item
                            Exit For
                        End If
                    End If

                Next

                ' There is no cached data, so the item is loaded from the database; a cached match
                ' already has MasterData and skips this block.
                If _cacheItem.MasterData Is Nothing Then

                    'Create CacheItem
                    _cacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap come from per-procedure settings, while
                    ' the CacheItemID set just above is the key that CacheExists looks for.
                    _cacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.StoredProc.usp_GetTeamHoliday)
                    _cacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.StoredProc.usp_GetTeamHoliday)
                    _cacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(DAL.Constants.Enums.StoredProc.usp_GetTeamHoliday)

                    Dim _connection As New DAL.Framework.Connection
                    Dim _command As SqlClient.SqlCommand
                    Dim _dataAdapter As New SqlClient.SqlDataAdapter
                    Dim _returnValues As Data.DataTable = New Data.DataTable
                    Dim _executionStart As Long = Date.Now.Ticks

                    ' SQLParameters builds new parameter objects on each read, so the set kept on
                    ' the item and the set added to the command below are separate instances; an
                    ' SqlParameter can belong to only one command's collection.
                    _cacheItem.Parameters = _cacheItem.SQLParameters

                    Try
                        'Open connection
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception, so the catch blocks below record it
                        ' through Finalise.
                        If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_connection.ConnectionError)

                        'Create command
                        _command = New SqlClient.SqlCommand With {
                                    .Connection = _connection.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = _cacheItem.QueryTimeout,
                                    .CommandText = _cacheItem.ProcName
                                }
                        _command.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
                        _dataAdapter.SelectCommand = _command

                        'Execute stored procedure
                        _returnValues.BeginLoadData()
                        _dataAdapter.Fill(_returnValues)
                        _returnValues.EndLoadData()

                        'Check MaxRows
                        Dim _rowCount = _returnValues.Rows.Count
                        ' When MaxRows is Nothing this comparison yields Nothing, which If treats
                        ' as False, so no cap applies. For example, with MaxRows 500 and 620 rows
                        ' returned, IsMaxRows is set and the first 500 rows are kept.
                        If _rowCount > _cacheItem.MaxRows Then
                            _cacheItem.IsMaxRows = True
                            _returnValues = _returnValues.AsEnumerable.Take(_cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        _cacheItem.MasterData = _returnValues
                        ' Only a fully loaded item is cached; any exception skips this Add, so
                        ' failed loads are never stored.
                        CacheItemList.Add(_cacheItem)

                        _cacheItem.Finalise(guid, _executionStart)

                    Catch ex As SqlClient.SqlException
                        ' A SqlException is passed in a different Finalise argument slot from
                        ' other exceptions, so the two kinds are recorded separately.
                        _cacheItem.Finalise(guid, _executionStart, Nothing, Nothing, ex)
                    Catch ex As Exception
                        _cacheItem.Finalise(guid, _executionStart, Nothing, ex)
                    Finally
                        _connection?.CloseConn()
                        _connection.Dispose()
                        _dataAdapter.Dispose()
                    End Try

                    ' A failed load returns at once and skips the MaxRows handler, while the outer
                    ' Finally still hides the hourglass.
                    If _cacheItem.Success = False Then Return _cacheItem

                End If

                ' Runs for truncated results, whether they were just loaded or found in the cache.
                If _cacheItem.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)
                Return _cacheItem

            Finally
                'Send feedback to client code
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
        ''' <summary>
        ''' Saves one team holiday; TeamHolidayID is sent in and read back, so the ProcResult's
        ''' ReturnValue holds the ID the procedure returns.
        ''' </summary>
        Public Function Save(HolidayDate As Date?, HolidayName As String, LocationID? As Integer, TeamHolidayID? As Integer) As DAL.Framework.ProcResult

            Dim _params As New List(Of SqlClient.SqlParameter)
            Dim guid As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("HolidayDate", SqlDbType.Date, ParameterDirection.Input, HolidayDate))
                _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("HolidayName", SqlDbType.VarChar, ParameterDirection.Input, HolidayName))
                _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                ' InputOutput lets the procedure write the saved row's ID back into this
                ' parameter.
                _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TeamHolidayID", SqlDbType.Int, ParameterDirection.InputOutput, TeamHolidayID))

                Dim _procResult As New DAL.Framework.ProcResult() With {.ProcName = "usp_SaveTeamHoliday", .RootName = "TeamHoliday", .Parameters = _params, .ProcType = Constants.Enums.ProcType.SAVE}

                'Execute stored procedure
                Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim _connection As New DAL.Framework.Connection
                Dim _command As SqlClient.SqlCommand
                Dim _executionStart As Long = Date.Now.Ticks

                Try
                    'Open connection
                    If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_connection.ConnectionError)

                    'Create command
                    _command = New SqlClient.SqlCommand With {.Connection = _connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.StoredProc.usp_SaveTeamHoliday), .CommandText = _procResult.ProcName}
                    _command.Parameters.AddRange(_params.ToArray)
                    _command.ExecuteNonQuery()

                    'Get return value
                    If _command.Parameters("@TeamHolidayID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TeamHolidayID")
                    ' The ID is read back by the name "@TeamHolidayID", and a DBNull value is
                    ' turned into an exception above, which the generic catch records.
                    _procResult.ReturnValue = _command.Parameters("@TeamHolidayID").Value

                    _procResult.Finalise(guid, _executionStart)

                Catch ex As SqlClient.SqlException
                    _procResult.Finalise(guid, _executionStart, Nothing, Nothing, ex)
                Catch ex As Exception
                    _procResult.Finalise(guid, _executionStart, Nothing, ex)
                Finally
                    ' Runs whether the save succeeded or failed, so related cached reads are
                    ' expired in both cases.
                    CacheExpiry.ExpireSaveRelatedCache()
                    _connection?.CloseConn()
                    _connection.Dispose()
                End Try

                Return _procResult

            Finally
                'Send feedback to client code
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
        ''' <summary>
        ''' Deletes one team holiday by ID; nothing is read back, so the result records only success
        ''' or the error.
        ''' </summary>
        Public Function Delete(TeamHolidayID? As Integer) As DAL.Framework.ProcResult

            Dim _params As New List(Of SqlClient.SqlParameter)
            Dim guid As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TeamHolidayID", SqlDbType.Int, ParameterDirection.Input, TeamHolidayID))

                Dim _procResult As New DAL.Framework.ProcResult() With {.ProcName = "usp_DeleteTeamHoliday", .RootName = "TeamHoliday", .Parameters = _params, .ProcType = Constants.Enums.ProcType.DELETE}

                'Execute stored procedure
                Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim _connection As New DAL.Framework.Connection
                Dim _command As SqlClient.SqlCommand
                Dim _executionStart As Long = Date.Now.Ticks

                Try
                    'Open connection
                    If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_connection.ConnectionError)

                    'Create command
                    _command = New SqlClient.SqlCommand With {.Connection = _connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.StoredProc.usp_DeleteTeamHoliday), .CommandText = _procResult.ProcName}
                    _command.Parameters.AddRange(_params.ToArray)
                    _command.ExecuteNonQuery()

                    _procResult.Finalise(guid, _executionStart)

                Catch ex As SqlClient.SqlException
                    _procResult.Finalise(guid, _executionStart, Nothing, Nothing, ex)
                Catch ex As Exception
                    _procResult.Finalise(guid, _executionStart, Nothing, ex)
                Finally
                    ' Related cache is expired even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    _connection?.CloseConn()
                    _connection.Dispose()
                End Try

                Return _procResult

            Finally
                'Send feedback to client code
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
