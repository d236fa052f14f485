' Serves change-log rows from an in-memory cache and saves change-log entries through stored
' procedures. Get first drops expired entries from the shared CacheItemList and reuses the newest
' entry whose ChangeLogID matches exactly. Only when no entry matches does it run
' usp_GetChangeLog, cap the rows at MaxRows and store the result. Save runs usp_SaveChangeLog and
' reads back the ChangeLogID. Whatever the outcome, Save then clears this cache and related silos'
' caches, so the next Get queries the database again. The Fields module holds the column names for
' reading the cached rows.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ChangeLog

    Public Class API

        ''' <summary>
        ''' Supplies the server, database, user name and password for every connection opened by Get
        ''' and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance, and cleared from outside by
        ''' CacheExpiry.ExpireSaveRelatedCache. A BlockingCollection is backed by a ConcurrentQueue
        ''' by default, so TryTake removes the oldest entry and Add appends at the end.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ChangeLog"
        ''' <summary>
        ''' True only when exactly one cached entry carries the id. For example, with two entries
        ''' sharing id 42, CacheExists(42) is False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' A null ChangeLogID is still passed to the procedure, and it forms its own cache key,
        ''' separate from any numbered id.
        ''' </summary>
        Public Function [Get](Optional ByVal ChangeLogID? As Integer = Nothing) As CacheItem

            'create new cache item object instance
            '-------------------------------------
            Dim itm As New CacheItem(ChangeLogID)

            'set other cache item stuff
            itm.ProcName = "usp_GetChangeLog"
            itm.RootName = "ChangeLog"
            itm.RootDisplayName = "ChangeLog"

            ' Stays Nothing and is handed to Finalise unchanged on every path.
            Dim userName As String = Nothing

            'only check for existing cached local if we have to (this helps avoid use of resource locks which in turns helps prevent deadlocks during stress testing)
            '---------------------------------------------------------------------------------------------------------------------------------------------------
            RENNONOR.LastActivityDateTime = Date.Now
            ' The Finally that pairs with this Try hides the hourglass on every exit, including
            ' the early Return on failure.
            Try

                'clean up any expired caches
                For n = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each existing entry is taken and checked
                    ' exactly once. For example, with three entries of which one has expired, two
                    ' are added back.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'check if cache exists (and get most recent to allow for max rows comparison)
                For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        ' Both branches reuse only an entry whose ChangeLogID passes
                        ' GeneralHelpers.ExactMatch, and they scan newest expiry first.
                        If Not GeneralHelpers.ExactMatch(item.ChangeLogID, ChangeLogID) Then Continue For
                        itm = item
                        Exit For
                    End If
                    If GeneralHelpers.ExactMatch(item.ChangeLogID, ChangeLogID) Then
                        itm = item
                        Exit For
                    End If
                Next

                'populate the master data if cache item is empty
                If itm.MasterData Is Nothing Then
                    ' The current tick count becomes the identifier that CacheExists looks up
                    ' later.
                    itm.CacheItemID = Date.Now.Ticks
                    itm.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetChangeLog)
                    itm.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetChangeLog)
                    itm.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetChangeLog)

                    Dim conn As Connection = New Connection
                    Dim cmd As SqlCommand
                    Dim dp As SqlDataAdapter = New SqlDataAdapter
                    Dim dt As DataTable = New DataTable

                    'populate the parameters (we use a getter method so when we repopulate after we have a max rows value, we get the evaluation done again)
                    '------------------------------------------------------------------------------------------------------------------------------------------
                    Dim start As Long = DateTime.Now.Ticks
                    itm.Parameters = itm.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'open connection
                        If Not conn.OpenConn(_appDbCredentials.Server,
                                             _appDbCredentials.Database,
                                             _appDbCredentials.UserName,
                                             _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        'create command
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = itm.QueryTimeout, .CommandText = itm.ProcName}
                        cmd.Parameters.AddRange(itm.SQLParameters.ToArray)
                        dp.SelectCommand = cmd

                        'load table (Fill method opens conn, executes command and disconnects)
                        dt.BeginLoadData()
                        ' Fill opens the connection itself if it is closed and restores its prior
                        ' state afterwards. Here the connection is already open.
                        dp.Fill(dt)
                        dt.EndLoadData()

                        'handle max rows situation
                        If dt.Rows.Count > itm.MaxRows Then
                            itm.IsMaxRows = True
                            ' Rows beyond the limit are dropped. For example, with MaxRows 500 and
                            ' 520 rows, the first 500 are kept and IsMaxRows is set. With exactly
                            ' 500 rows, nothing is flagged.
                            dt = dt.AsEnumerable.Take(itm.MaxRows).CopyToDataTable
                        End If

                        'save master data in the cache item
                        itm.MasterData = dt

                        'add cache item to the cache list
                        CacheItemList.Add(itm)

                        'enable SQL auditing
                        itm.Finalise(userName, start)
                        ' The item is already in the cache list before Finalise runs, so later
                        ' calls can reuse it.
                        Exit Try

                    Catch sqlExc As SqlException
                        ' Failures are not rethrown. They are recorded on the item through
                        ' Finalise, and the caller reads Success.
                        itm.Finalise(userName, start, sqlException:=sqlExc)
                        Exit Try

                    Catch exc As Exception
                        itm.Finalise(userName, start, exception:=exc)
                        Exit Try

                    Finally
                        'tidy up
                        conn?.CloseConn()
                        ' Runs whether the query succeeded or failed, so the connection and
                        ' adapter are released on every path.
                        conn.Dispose()
                        dp.Dispose()


                    End Try

                    'check return value
                    If Not itm.Success Then Return itm

                End If

                'handle max row situation
                If itm.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(itm)

            Finally
                ' Runs for cache hits and misses alike.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            'return
            '------
            Return itm

        End Function

        ''' <summary>
        ''' Every argument defaults to Nothing, and each is sent as a typed parameter. Only
        ''' ChangeLogID is two-way, carrying the saved row's id back out.
        ''' </summary>
        Public Function Save(Optional ChangeLogID As Integer? = Nothing,
                             Optional ChangeLogTypeID As Integer? = Nothing,
                             Optional ChangeText As String = Nothing,
                             Optional ItemID As Integer? = Nothing,
                             Optional ItemName As String = Nothing,
                             Optional ParentItemID As Integer? = Nothing,
                             Optional ParentItemName As String = Nothing,
                             Optional ProcRootID As Integer? = Nothing,
                             Optional WebUID As Integer? = Nothing,
                             Optional FileRefID As Integer? = Nothing,
                             Optional ClientID? As Integer = Nothing) As ProcResult


            Dim Parameters As New List(Of SqlParameter)
            ' Passed unchanged to Finalise, as in Get.
            Dim userName As String = Nothing

            'only check for existing cached local if we have to (this helps avoid use of resource locks which in turns helps prevent deadlocks during stress testing)
            '---------------------------------------------------------------------------------------------------------------------------------------------------
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'load parameters
                Parameters.Add(ParameterHelper.CreateParameter("ChangeLogID", SqlDbType.Int, ParameterDirection.InputOutput, ChangeLogID))
                Parameters.Add(ParameterHelper.CreateParameter("ChangeLogTypeID", SqlDbType.Int, ParameterDirection.Input, ChangeLogTypeID))
                Parameters.Add(ParameterHelper.CreateParameter("ChangeText", SqlDbType.VarChar, ParameterDirection.Input, ChangeText))
                Parameters.Add(ParameterHelper.CreateParameter("ItemID", SqlDbType.Int, ParameterDirection.Input, ItemID))
                Parameters.Add(ParameterHelper.CreateParameter("ItemName", SqlDbType.VarChar, ParameterDirection.Input, ItemName))
                Parameters.Add(ParameterHelper.CreateParameter("ParentItemID", SqlDbType.Int, ParameterDirection.Input, ParentItemID))
                Parameters.Add(ParameterHelper.CreateParameter("ParentItemName", SqlDbType.VarChar, ParameterDirection.Input, ParentItemName))
                Parameters.Add(ParameterHelper.CreateParameter("ProcRootID", SqlDbType.Int, ParameterDirection.Input, ProcRootID))
                Parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                Parameters.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))

                ' Collects the procedure name, parameters and outcome that are returned to the
                ' caller instead of an exception.
                Dim pr As ProcResult = New ProcResult With {.ProcName = "usp_SaveChangeLog", .RootName = "ChangeLog", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand
                Dim start As Long = DateTime.Now.Ticks
            
                Try
                    'open connection
                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    'create command
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveChangeLog), .CommandText = pr.ProcName}
                    ' Parameters is built fresh on each call, so its objects are not attached to
                    ' any other command.
                    cmd.Parameters.AddRange(Parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    'get return value
                    If cmd.Parameters("@ChangeLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ChangeLogID")
                    ' The boxed Integer from the output parameter unboxes directly into Integer?.
                    ' A DBNull result is turned into an exception just above, so it reaches the
                    ' general Catch and Finalise.
                    pr.ReturnValue = DirectCast(cmd.Parameters("@ChangeLogID").Value, Integer?)
                    pr.Finalise(userName, start)
                    Exit Try

                Catch sqlException As SqlException
                    ' Errors are captured on the ProcResult and returned, never rethrown.
                    pr.Finalise(userName, start, sqlException:=sqlException)
                    Exit Try

                Catch exception As Exception
                    pr.Finalise(userName, start, exception:=exception)
                    Exit Try

                Finally
                    ' Runs in Finally, so the related caches are cleared even when the save
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    'tidy up
                    conn?.CloseConn()
                    ' The open and the execute sit in the same Try, so a failed open is also
                    ' followed by this cleanup.
                    conn.Dispose()

                End Try


                ' Inside the outer Try, so the hourglass is hidden after this value is computed.
                Return pr

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class


    'cache expiry helper class
    '-------------------------
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the cache lists of seven data-layer silos, including this one. Each of them
        ''' re-queries on its next Get.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        End Sub

    End Class

    'cache item 
    '----------
    Public Class CacheItem
        Inherits Framework.CacheItem


        ''' <summary>
        ''' This id feeds the stored-procedure parameter and serves as the match key in the cache
        ''' lookup in Get.
        ''' </summary>
        Property ChangeLogID As Integer?


        ''' <summary>
        ''' Builds a new parameter list on every read, so the value reflects ChangeLogID at the time
        ''' of reading.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ChangeLogID", SqlDbType.Int, ParameterDirection.Input, ChangeLogID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the same SQLParameters set.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As List(Of SqlParameter) = New List(Of SqlParameter)

                'add all sql params (excluding any return parameters)
                params.AddRange(SQLParameters)

                'return
                Return params
            End Get
        End Property

        'check constructor
        '------------------
        Public Sub New()
            'must be declared explicitely
        End Sub


        ''' <summary>
        ''' Fixes the id that both the cache lookup and the procedure call use.
        ''' </summary>
        Public Sub New(ChangeLogID? As Integer)
            Me.ChangeLogID = ChangeLogID
        End Sub

    End Class


    ''' <summary>
    ''' The upper-case column names used to read fields from the cached rows.
    ''' </summary>
    Public Module Fields

        'this list should only contain fields that are present in linq cachitem declaration
        '--------------------------------------------------------------------------------------

        Public ADDEDTEXT As String = "ADDEDTEXT"

        Public CHANGELOGID As String = "CHANGELOGID"

        Public CHANGELOGTYPENAME As String = "CHANGELOGTYPENAME"

        Public CHANGETEXT As String = "CHANGETEXT"

        Public ITEMNAME As String = "ITEMNAME"

        Public ITEMTYPENAME As String = "ITEMTYPENAME"

        Public PARENTITEMNAME As String = "PARENTITEMNAME"

        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

        Public CLIENTID As String = "CLIENTID"

    End Module

End Namespace
