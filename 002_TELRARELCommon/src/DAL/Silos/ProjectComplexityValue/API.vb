' Reads, saves and deletes project complexity values through stored procedures, and keeps read
' results in an in-memory cache. Get drops expired entries, then either reuses the newest cached
' table that covers the requested type ID or queries the database and caches the result. It then
' returns a filtered copy built by CacheItem.ApplyLinq. Save and Delete run their procedures on a
' fresh connection and clear the cache in their Finally blocks through CacheExpiry, so the next
' Get reloads. Get, Save and Delete each stamp RENNONOR.LastActivityDateTime and hide the
' hourglass callback in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectComplexityValue
    Public Class API
        ''' <summary>
        ''' Connection details used for every OpenConn call, fixed when the object is constructed.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe list of cached query results; Get prunes it and adds to it, and the
        ''' CacheExpiry methods clear the list held by RENNONOR.DataLayer.ProjectComplexityValue.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProjectComplexityValue"
        ''' <summary>
        ''' Tests if a cache item exists - note, returns true even if it has expirfed, use the Success property for that
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts the entries whose CacheItemID equals id, so the result is True only when
                ' exactly one entry has that ID; expired entries still count until the next Get
                ' prunes them.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Defines a new DAL, populated from application specific credentials
        ''' </summary>
        ''' <param name="appDbCredentials"></param>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Passing Nothing asks for every row, while a type ID asks only for rows of that type;
        ''' ApplyLinq applies that filter to whichever table is used.
        ''' </summary>
        Public Function [Get](Optional ProjectComplexityTypeID As Integer? = Nothing) As CacheItem

            ' Starts as an empty request carrying the type ID; it is replaced when a cached entry
            ' is reused, and otherwise filled from the database below.
            Dim rvCacheItem As New CacheItem(ProjectComplexityTypeID)

            rvCacheItem.ProcName = "usp_GetProjectComplexityValue"
            rvCacheItem.RootName = "ProjectComplexityValue"
            rvCacheItem.RootDisplayName = "ProjectComplexityValue"

            Dim errorIdentifier As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'Cache Expiry
                For n = 1 To CacheItemList.Count
                    ' Each entry is taken once and put back only if it has not expired. The For
                    ' bound is read once, and a default BlockingCollection is backed by a FIFO
                    ' queue, so re-added entries go to the back and each entry is checked exactly
                    ' once.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Entries that expire latest come first, so the most recently loaded match wins.
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ' A truncated table may lack rows, so it is reused only for an ExactMatch on
                    ' its type ID. A complete table with type ID Nothing serves any request: for
                    ' example, a cached full load answers Get(3), and ApplyLinq keeps only the
                    ' type 3 rows.
                    If item.IsMaxRows Then
                        'Get a MaxRows item if requested specifically
                        If item.ProjectComplexityTypeID.ExactMatch(ProjectComplexityTypeID) Then
                            rvCacheItem = item
                            Exit For
                        End If
                    ElseIf item.ProjectComplexityTypeID Is Nothing OrElse item.ProjectComplexityTypeID.ExactMatch(ProjectComplexityTypeID) Then
                        rvCacheItem = item
                        Exit For
                    End If
                Next

                ' Entries are added to the cache only after MasterData is set, so missing
                ' MasterData means nothing was reused and the procedure must run.
                If rvCacheItem.MasterData Is Nothing Then
                    ' The tick count gives the new entry an ID that CacheExists can look up.
                    rvCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row limit are read per procedure from the data
                    ' layer settings.
                    rvCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectComplexityValue)
                    rvCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectComplexityValue)
                    rvCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectComplexityValue)
                    Dim SqlConn As New Connection
                    Dim sqlcmd As SqlClient.SqlCommand
                    Dim sqlda As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Create the Read Transaction in the Log
                    Dim TransactionID As Long = DateTime.Now.Ticks
                    'Add the parameters for the SelectCommand
                    rvCacheItem.Parameters = rvCacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke
                        ' A failed open is turned into an exception so it is finalised like any
                        ' other error.
                        If Not SqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(SqlConn.ConnectionError)
                        sqlcmd = New SqlClient.SqlCommand With {
                            .Connection = SqlConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = rvCacheItem.QueryTimeout,
                            .CommandText = rvCacheItem.ProcName
                        }

                        ' SQLParameters builds a new list on every read, so the command gets
                        ' parameter objects separate from the ones stored in Parameters.
                        sqlcmd.Parameters.AddRange(rvCacheItem.SQLParameters.ToArray)
                        sqlda.SelectCommand = sqlcmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows.
                        dt.BeginLoadData()
                        sqlda.Fill(dt)
                        dt.EndLoadData()
                        ' For example, with MaxRows at 1000 and 1,250 rows returned, the first
                        ' 1000 are kept and IsMaxRows is set. If MaxRows is Nothing the comparison
                        ' is not True and nothing is trimmed.
                        If dt.Rows.Count > rvCacheItem.MaxRows Then
                            rvCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(rvCacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        rvCacheItem.MasterData = dt
                        ' Reached only after a successful fill, so failed loads never enter the
                        ' cache.
                        CacheItemList.Add(rvCacheItem)
                        ' Finalise records the outcome; a SQL error goes in the fifth argument and
                        ' any other exception in the fourth.
                        rvCacheItem.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, Nothing, False)
                    Catch sqlex As SqlClient.SqlException
                        rvCacheItem.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        rvCacheItem.Finalise(errorIdentifier, TransactionID, Nothing, ex, Nothing, False)
                    Finally
                        If SqlConn IsNot Nothing Then SqlConn.CloseConn()
                        SqlConn.Dispose()
                        sqlda.Dispose()
                    End Try
                    ' If not MasterData then there was an error, return immediately
                    If Not rvCacheItem.Success Then Return rvCacheItem

                End If
                If rvCacheItem.IsMaxRows Then
                    ' Raised for reused and freshly loaded truncated results alike, so the handler
                    ' is told on every such call.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(rvCacheItem)
                End If

                ' Returns a new CacheItem with its own DataTable, so callers cannot alter the
                ' cached MasterData.
                Return rvCacheItem.ApplyLinq(ProjectComplexityTypeID)

            Finally
                ' Runs on every exit path, including the early return on failure and cache hits
                ' where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

        ''' <summary>
        ''' Runs the save procedure with the given values and returns the resulting
        ''' ProjectComplexityValueID in ReturnValue.
        ''' </summary>
        Public Function Save(MaxValue As Integer?, MinValue As Integer?, ProjectComplexityID As Integer?, ProjectComplexityTypeID As Integer?, ProjectComplexityValueID As Integer?) As ProcResult

            ' Declare Parameter List
            Dim ParameterList As New List(Of SqlClient.SqlParameter)

            Dim errorIdentifier As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' Add the Parameters
                ParameterList.Add(ParameterHelper.CreateParameter("MaxValue", SqlDbType.Int, ParameterDirection.Input, MaxValue))
                ParameterList.Add(ParameterHelper.CreateParameter("MinValue", SqlDbType.Int, ParameterDirection.Input, MinValue))
                ParameterList.Add(ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
                ParameterList.Add(ParameterHelper.CreateParameter("ProjectComplexityTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityTypeID))
                ' InputOutput, so the ID set by the procedure comes back through this same
                ' parameter and is read after execution.
                ParameterList.Add(ParameterHelper.CreateParameter("ProjectComplexityValueID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectComplexityValueID))

                ' Define the return value
                Dim rvSaveResult As New ProcResult With {.ProcName = "usp_SaveProjectComplexityValue", .RootName = "ProjectComplexityValue", .Parameters = ParameterList, .ProcType = Constants.Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke
                ' Create the DB Connection
                Dim SqlConn As New Connection
                Dim sqlCmd As SqlClient.SqlCommand

                ' Create the Read Transaction in the Log
                Dim TransactionID As Long = DateTime.Now.Ticks
                ' The inner Try finalises any error, while the outer Try only makes sure the
                ' hourglass is hidden.
                Try
                    ' Open the DB Connection
                    If Not SqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(SqlConn.ConnectionError)
                    ' Create the SQL Command Object
                    sqlCmd = New SqlClient.SqlCommand With {
                            .Connection = SqlConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProjectComplexityValue),
                            .CommandText = rvSaveResult.ProcName
                        }
                    ' Add the Parameters
                    sqlCmd.Parameters.AddRange(ParameterList.ToArray)
                    ' Execute Command
                    sqlCmd.ExecuteNonQuery()
                    ' A null output counts as a failure: it falls to the general Catch, so
                    ' ReturnValue is left unset.
                    If sqlCmd.Parameters("@ProjectComplexityValueID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectComplexityValueID")
                    rvSaveResult.ReturnValue = DirectCast(sqlCmd.Parameters("@ProjectComplexityValueID").Value, Integer?)
                    rvSaveResult.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    rvSaveResult.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    rvSaveResult.Finalise(errorIdentifier, TransactionID, Nothing, ex, Nothing, False)
                Finally
                    ' The cache is cleared whether or not the save succeeded, so the next Get
                    ' reloads from the database.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If SqlConn IsNot Nothing Then SqlConn.CloseConn()
                    SqlConn.Dispose()
                End Try
                Return rvSaveResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

        ''' <summary>
        ''' Deletes one value by ID; no output is read, so the result reflects only whether the
        ''' procedure raised an error.
        ''' </summary>
        Public Function Delete(ProjectComplexityValueID As Integer?) As ProcResult

            ' Declare Parameter List
            Dim ParameterList As New List(Of SqlClient.SqlParameter)

            Dim errorIdentifier As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' Add the Parameters
                ParameterList.Add(ParameterHelper.CreateParameter("ProjectComplexityValueID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityValueID))

                ' Define the return value
                Dim rvDeleteResult As New ProcResult With {.ProcName = "usp_DeleteProjectComplexityValue", .RootName = "ProjectComplexityValue", .Parameters = ParameterList, .ProcType = Constants.Enums.ProcType.DELETE}

                RENNONOR.ShowDALHourGlass?.Invoke
                ' Create the DB Connection
                Dim SqlConn As New Connection

                ' Create the Read Transaction in the Log
                Dim TransactionID As Long = DateTime.Now.Ticks
                Try
                    ' Open the DB Connection
                    If Not SqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(SqlConn.ConnectionError)
                    ' Create the SQL Command Object
                    Dim sqlCmd As New SqlClient.SqlCommand With {
                            .Connection = SqlConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProjectComplexityValue),
                            .CommandText = rvDeleteResult.ProcName
                        }
                    ' Add the Parameters
                    sqlCmd.Parameters.AddRange(ParameterList.ToArray)
                    ' Execute Command
                    sqlCmd.ExecuteNonQuery()

                    rvDeleteResult.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    rvDeleteResult.Finalise(errorIdentifier, TransactionID, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    rvDeleteResult.Finalise(errorIdentifier, TransactionID, Nothing, ex, Nothing, False)
                Finally
                    ' Clears the cache just as Save does, even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    If SqlConn IsNot Nothing Then SqlConn.CloseConn()
                    SqlConn.Dispose()
                End Try
                Return rvDeleteResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class
End Namespace
