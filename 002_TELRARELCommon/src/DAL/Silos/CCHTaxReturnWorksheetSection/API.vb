' Gives cached read access and uncached save and delete access to worksheet section rows through
' three stored procedures. Get first drops expired entries from the shared CacheItemList, reuses
' the freshest cached result that can answer the request, and otherwise runs the read procedure,
' caps the rows at MaxRows and adds the new entry to the list. Each successful Get hands back a
' filtered copy made by CacheItem.ApplyLinq rather than the cached table itself. Save and Delete
' each open their own connection, run one procedure, and always finish by clearing this cache and
' the CCHTaxReturnField cache through CacheExpiry, so a later Get rereads the database.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.CCHTaxReturnWorksheetSection
Public Class API
    ''' <summary>
    ''' Connection details passed to every OpenConn call; set once by the constructor and read by
    ''' Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared pool of cached read results: Get purges it and adds to it, and CacheExpiry clears it
    ''' wholesale after any save or delete. BlockingCollection lets concurrent callers use TryTake
    ''' and Add.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnWorksheetSection"
    ''' <summary>
    ''' True only when exactly one cached item carries the given CacheItemID; no match, or two items
    ''' with the same ID, both give False. IDs come from DateTime.Now.Ticks at fetch time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (CacheItemList.
                Where(Function(item) item.CacheItemID = id).
                Count = 1)
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' A FragmentID of Nothing asks for all rows, and a value asks for only the rows whose
    ''' FRAGMENTID column equals it. A failed fetch returns the unfiltered item so the caller can
    ''' read its Success state.
    ''' </summary>
    Public Function [Get](Optional ByVal FragmentID As Integer? = Nothing) As CacheItem
        Dim newCacheItem As New CacheItem(FragmentID)
        ' Set some required attributes for Get requests 
        newCacheItem.ProcName = "usp_GetCCHTaxReturnWorksheetSection"
        newCacheItem.RootName = "CCHTaxReturnWorksheetSection"
        newCacheItem.RootDisplayName = "CCHTaxReturnWorksheetSection"

        ' Start - Standard Portion
        Dim readLock As String = Nothing
        ' Records the time of this call before any work, including on a cache hit.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Purge the cache of any items that have expired 
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            ' Attempt to locate a valid cache item 
            ' For max rows cache items, search for a cache item with more rows than will satisfy the current requirements for this cache item 
            ' For reg cache items, search for a cache item with more rows than will satisfy the current requirements for this cache item 
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then
                        newCacheItem = item
                        Exit For
                    End If
                Else
                    If Not item.FragmentID Is Nothing Then
                        If GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then
                            newCacheItem = item
                            Exit For
                        End If
                    Else
                        newCacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' Missing MasterData means no usable cache entry was found, so the item must be
            ' fetched.
            If newCacheItem.MasterData Is Nothing Then
                ' Ticks at fetch time become the ID that CacheExists looks up.
                newCacheItem.CacheItemID = DateTime.Now.Ticks
                ' Apply Query Timeout 
                newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetCCHTaxReturnWorksheetSection)
                ' Apply Cache Expiry Minutes 
                Dim tmpCacheExpiryMins As Integer? = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetCCHTaxReturnWorksheetSection)
                newCacheItem.CacheExpiryMins = tmpCacheExpiryMins
                ' Cater for global max rows only if not set at the cache collection level 
                newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetCCHTaxReturnWorksheetSection)

                Dim conn As New Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim dataAdapter As New SqlClient.SqlDataAdapter
                Dim dataTable As New DataTable
                Dim correlationID As Int64 = DateTime.Now.Ticks
                ' Set parameters 
                newCacheItem.Parameters = newCacheItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    sqlCommand = New SqlClient.SqlCommand() With { _
                        .Connection = conn.Conn, _
                        .CommandType = CommandType.StoredProcedure, _
                        .CommandTimeout = newCacheItem.QueryTimeout, _
                        .CommandText = newCacheItem.ProcName _
                    }
                    sqlCommand.Parameters.AddRange(newCacheItem.SQLParameters().ToArray())
                    dataAdapter.SelectCommand = sqlCommand
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads the rows; EndLoadData restores them.
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()
                    ' If the user has requested max rows, check to see if the number of rows returned is >= max rows + 1 
                    Dim totalRows As Integer = dataTable.Rows.Count
                    ' Example: with MaxRows 100 and 101 rows returned, the item is flagged
                    ' IsMaxRows and only the first 100 rows are kept, so the flag shows that more
                    ' rows exist.
                    If totalRows > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        ' Only take the specified number of max rows specified by the user 
                        dataTable = dataTable.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                    End If
                    newCacheItem.MasterData = dataTable
                    ' The item goes into the cache before Finalise runs, and a later Get can reuse
                    ' it from this point.
                    CacheItemList.Add(newCacheItem)
                    newCacheItem.Finalise(readLock, correlationID)
                Catch ex As SqlClient.SqlException
                    newCacheItem.Finalise(readLock, correlationID, , , ex)
                Catch ex As Exception
                    newCacheItem.Finalise(readLock, correlationID, , ex)
                Finally
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' A failed fetch returns early, which skips both the max-rows handler and the LINQ
                ' copy.
                If Not newCacheItem.Success Then Return newCacheItem
            End If

            ' Also runs on cache hits, because IsMaxRows stays on the cached item.
            If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
            ' Returns a fresh item with its own DataTable, so callers that change rows do not
            ' alter the cached copy.
            Return newCacheItem.ApplyLinq(FragmentID)
        Finally
            ' Runs on every exit path, including cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' Saves one worksheet section row and returns a ProcResult whose ReturnValue is the
    ''' TaxReturnWorksheetSectionID that the procedure writes back through the input/output
    ''' parameter.
    ''' </summary>
    Public Function Save(ByVal FragmentID As Integer?, ByVal TaxReturnWorksheetSectionID As Integer?, _
    ByVal WorksheetSectionName As String, _
    ByVal SortOrder As Integer?, _
    ByVal GridName As String, _
    ByVal WorksheetSubSectionName As String) _
    As ProcResult
        Dim newProcResult As ProcResult
        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        ' Start - Standard Portion
        Dim writeLock As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' FragmentID Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("FragmentID", SqlDbType.Int, ParameterDirection.Input, FragmentID))
            ' TaxReturnWorksheetSectionID Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnWorksheetSectionID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnWorksheetSectionID))
            ' WorksheetSectionName Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("WorksheetSectionName", SqlDbType.VarChar, ParameterDirection.Input, WorksheetSectionName))
            ' SortOrder Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
            ' GridName Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("GridName", SqlDbType.VarChar, ParameterDirection.Input, GridName))
            ' WorksheetSubSectionName Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("WorksheetSubSectionName", SqlDbType.VarChar, ParameterDirection.Input, WorksheetSubSectionName))

            ' The result object exists before the connection opens, so Finalise can still record
            ' any failure below on it.
            newProcResult = New ProcResult() With { _
                .ProcName = "usp_SaveCCHTaxReturnWorksheetSection", _
                .RootName = "CCHTaxReturnWorksheetSection", _
                .Parameters = sqlParameters, _
                .ProcType = Enums.ProcType.SAVE _
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCommand As SqlClient.SqlCommand
            Dim correlationID As Int64 = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                sqlCommand = New SqlClient.SqlCommand() With { _
                    .Connection = conn.Conn, _
                    .CommandType = CommandType.StoredProcedure, _
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveCCHTaxReturnWorksheetSection), _
                    .CommandText = newProcResult.ProcName _
                }
                sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                sqlCommand.ExecuteNonQuery()
                ' A procedure that leaves the ID null counts as a failure: the exception thrown
                ' here is caught below and passed to Finalise. The '@' prefix in this lookup must
                ' match the name the parameter was created with.
                If sqlCommand.Parameters("@TaxReturnWorksheetSectionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnWorksheetSectionID")
                ' The boxed Integer unboxes directly to Integer?.
                newProcResult.ReturnValue = DirectCast(sqlCommand.Parameters("@TaxReturnWorksheetSectionID").Value, Integer?)
                newProcResult.Finalise(writeLock, correlationID)
            Catch exSql As SqlClient.SqlException
                newProcResult.Finalise(writeLock, correlationID, , , exSql)
            Catch ex As Exception
                newProcResult.Finalise(writeLock, correlationID, , ex)
            Finally
                ' Caches are cleared whether the save succeeded or failed, and before the
                ' connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
        Return newProcResult
        ' End - Standard Portion
    End Function
    ''' <summary>
    ''' Deletes the row with the given ID and returns a ProcResult; no value is read back.
    ''' </summary>
    Public Function Delete(ByVal TaxReturnWorksheetSectionID As Integer?) _
        As ProcResult
        Dim newProcResult As ProcResult
        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        ' Start - Standard Portion
        Dim writeLock As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' TaxReturnWorksheetSectionID Parameter 
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnWorksheetSectionID", SqlDbType.Int, ParameterDirection.Input, TaxReturnWorksheetSectionID))

            newProcResult = New ProcResult() With { _
                .ProcName = "usp_DeleteCCHTaxReturnWorksheetSection", _
                .RootName = "CCHTaxReturnWorksheetSection", _
                .Parameters = sqlParameters, _
                .ProcType = Enums.ProcType.DELETE _
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCommand As SqlClient.SqlCommand
            Dim correlationID As Int64 = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                sqlCommand = New SqlClient.SqlCommand() With { _
                    .Connection = conn.Conn, _
                    .CommandType = CommandType.StoredProcedure, _
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteCCHTaxReturnWorksheetSection), _
                    .CommandText = newProcResult.ProcName _
                }
                sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                sqlCommand.ExecuteNonQuery()
                newProcResult.Finalise(writeLock, correlationID)
            Catch exSql As SqlClient.SqlException
                newProcResult.Finalise(writeLock, correlationID, , , exSql)
            Catch ex As Exception
                newProcResult.Finalise(writeLock, correlationID, , ex)
            Finally
                ' Clears the same caches as Save, again on both success and failure.
                CacheExpiry.ExpireDeleteRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
        Return newProcResult
        ' End - Standard Portion
    End Function
End Class
End Namespace
