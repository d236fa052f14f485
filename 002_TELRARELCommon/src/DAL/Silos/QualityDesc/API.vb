Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data

Namespace DAL.Silos.QualityDesc
''' <summary>
''' Get serves QualityDesc rows from an in-process cache of proc results. Save and Delete run their
''' procs and then clear this cache and the related caches.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Each entry holds the result of one proc call, with the parameters it was loaded with and its
    ''' own expiry time.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "QualityDesc"
    ''' <summary>
    ''' True only when exactly one cached entry carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#Region "New"
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    ''' <summary>
    ''' A Nothing argument means no filter on that column. Returns a filtered copy of a cached or
    ''' freshly loaded entry. If loading fails, returns the unfiltered item as Finalise left it.
    ''' </summary>
    Public Function [Get](Optional QualityDescID As Integer? = Nothing, Optional TeamRoleID As Integer? = Nothing, Optional JobTitleGroupID As Integer? = Nothing) As CacheItem

        '--------------------------------
        ' Define Name
        ' i.e. a unique identifier 
        '      for this data iteration
        '--------------------------------

        '#############################################################################################################################################
        '#############################################################################################################################################
        '#############################################################################################################################################
        Dim item As New CacheItem(QualityDescID, TeamRoleID, JobTitleGroupID)

        '--------------------------------
        ' Default ProcName
        ' If prefixed with "!", indicates 
        ' that proc already includes the
        ' schema (no need to add "dbo.")
        '--------------------------------
        item.ProcName = "usp_GetQualityDesc"

        '--------------------------------
        ' Class Name 
        ' Inc in CacheItem (to be used by 
        ' a future ExpireCache method)
        '--------------------------------
        item.RootName = "QualityDesc"

        '--------------------------------
        ' Root Custom Display Name
        ' Inc in CacheItem, not currently 
        ' used in the Initialise() method)
        '--------------------------------
        item.RootDisplayName = "QualityDesc"
        '#############################################################################################################################################
        '#############################################################################################################################################
        '#############################################################################################################################################

        '--------------------------------
        ' Used to instant feedback
        ' of subsequent error/success messages
        '--------------------------------
        Dim message As String = Nothing

        '########################################
        ' Uncomment when you want instant IsBusy feedback 
        '    (will run during the cursor waiting phase on hover, not prior)
        '########################################
        Helpers.RENNONOR.LastActivityDateTime = Date.Now
        ' The outer Try makes HideDALHourGlass run on every exit, including the early return after
        ' a failed load.
        Try

            '#########################################################################
            '####################### REMOVE EXPIRED CACHES ###########################
            '#########################################################################
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            '#########################################################################
            '#########################################################################
            '#########################################################################

            '#########################################################################
            '########################### GET CACHEITEM ###############################
            '#########################################################################
            'NOTE - obivioulsly this more complex than just CacheItemList.TryTake(item)
            '       due to the need for paramters
            '########################################
            Dim itemFromCache As CacheItem
            ' Entries with the latest expiry are checked first, so the most recently loaded
            ' matching entry wins.
            For Each _item In (From cached In CacheItemList
                               Order By cached.ExpiryDateTime Descending)
                itemFromCache = _item
                ' A truncated entry is reused only when all three parameters match exactly.
                ' Filtering a cut-down table in memory could hide rows the proc would have
                ' returned.
                If itemFromCache.IsMaxRows = True Then

                    '------------------------------------------------------------------------
                    ' NOTE : If record was retrieved via a StoredProcedure, and the item is 
                    '        "IsMaxRows", then ONLY retrieve the cache if an exact match of 
                    '        sp parameters.
                    '        This is becuase selctions from Linq filtering an initially 
                    '        truncated datatable will return data that is misleading to 
                    '        the user.  
                    '        For Example : If the StoredProcedure "usp_GetQualityDesc" 
                    '        returns all OPEN Project (i.e. QualityDescStatusID=1) and no 
                    '        Project is actioned by this user, they will not be aware that the 
                    '        largest MaxRows Project list (which was truncated) for other 
                    '        QualityDescStatusID's (i.e. ALL & COMPLETE) contains their Projects.
                    '
                    ' Condition 1 - Ensures that we do not return a smaller subset of the 
                    '               data if the larger nonlinq filtered data set was truncated 
                    '               (to the maxrows setting)
                    ' Condition 2 - Ensures that we do not return a bigger subset of the 
                    '               data fromt eh maxrows truncated filtered data set
                    '        In both eventualitities, we go back to the SQL Server to make
                    '        sure the user is aware of their full data set
                    '------------------------------------------------------------------------

                    If Not Helpers.GeneralHelpers.ExactMatch(itemFromCache.QualityDescID, QualityDescID) OrElse
                            Not Helpers.GeneralHelpers.ExactMatch(itemFromCache.TeamRoleID, TeamRoleID) OrElse
                            Not Helpers.GeneralHelpers.ExactMatch(itemFromCache.JobTitleGroupID, JobTitleGroupID) Then
                        Continue For
                    Else
                        ' Pass - an exact match
                        item = itemFromCache
                        Exit For
                    End If

                Else
                    ' A complete entry loaded with Nothing for a parameter holds every value of
                    ' it, so it can serve any requested value, and ApplyLinq narrows it
                    ' afterwards. For example, an entry loaded with (Nothing, 5, Nothing) serves a
                    ' request for (12, 5, 3). An entry loaded for a specific value serves only
                    ' requests that ExactMatch accepts for that value.
                    If itemFromCache.QualityDescID Is Nothing OrElse
                            Helpers.GeneralHelpers.ExactMatch(itemFromCache.QualityDescID, QualityDescID) Then
                        If itemFromCache.TeamRoleID Is Nothing OrElse
                                Helpers.GeneralHelpers.ExactMatch(itemFromCache.TeamRoleID, TeamRoleID) Then
                            If itemFromCache.JobTitleGroupID Is Nothing OrElse
                                    Helpers.GeneralHelpers.ExactMatch(itemFromCache.JobTitleGroupID, JobTitleGroupID) Then
                                ' The cached entry already has MasterData, so the database load
                                ' below is skipped.
                                item = itemFromCache
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            '########################################
            ' Make SP or fileSystem call 
            '    if item doesn't exist in cache
            '########################################
            If item.MasterData Is Nothing Then

                '--------------------------------
                ' Prepare item for Caching
                ' and successful data retreval
                '--------------------------------
                ' NB - by adding the item to the 
                '      cueList/CacheItemList now,
                '      it makes it available for
                '      subsequent calls.
                item.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up per proc, so this proc can be
                ' tuned without changing the cache logic.
                item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(BusVar.ProcCaches.usp_GetQualityDesc)
                item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(BusVar.ProcCaches.usp_GetQualityDesc)
                item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(BusVar.ProcCaches.usp_GetQualityDesc)

                Dim connx As New Framework.Connection
                Dim cmdx As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                '########################################
                ' Get new data
                '########################################
                Dim connStarted As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try

                    '--------------------------------
                    ' NB : If you are experiencing 
                    '      query timeouts, either:
                    '      1. Increase SQL Server
                    '            timeout setting
                    '      2. Increase Hourglass
                    '            timeout setting 
                    '--------------------------------

                    '--------------------------------
                    ' Show wait/progress/hourglass symbol
                    ' (if you have specified it)
                    '--------------------------------
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                    '--------------------------------
                    ' Open connection 
                    '--------------------------------
                    If Not connx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connx.ConnectionError)

                    '--------------------------------
                    ' Create & Init Command
                    '--------------------------------
                    cmdx = New SqlClient.SqlCommand
                    With cmdx
                        .Connection = connx.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = item.QueryTimeout
                        .CommandText = item.ProcName
                        '--------------------------------
                        ' Add Paramters (if these exist)
                        '--------------------------------
                        .Parameters.AddRange(item.SQLParameters.ToArray)
                    End With
                    da.SelectCommand = cmdx

                    '--------------------------------
                    ' Execute & Close Connection
                    '--------------------------------
                    dt.BeginLoadData()
                    ' Between BeginLoadData and EndLoadData, notifications, index upkeep and
                    ' constraint checks are suspended. EndLoadData applies constraints again and
                    ' can throw if rows break them, which leads to the general catch.
                    da.Fill(dt)
                    dt.EndLoadData()

                    '########################################
                    ' Setting .IsMaxRows (before .ApplyLinq), 
                    '    will ensure LinqParams remain intact
                    '########################################
                    Dim rowCount As Int32 = dt.Rows.Count
                    ' Only a result with more than MaxRows rows is flagged. For example, with
                    ' MaxRows 500, a result of 501 rows keeps the first 500 in proc order and sets
                    ' IsMaxRows, while exactly 500 rows are kept whole and not flagged. With
                    ' MaxRows 0, any non-empty result gives an empty Take, and CopyToDataTable
                    ' then throws.
                    If rowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = (From row In dt
                            Take item.MaxRows).CopyToDataTable
                    End If

                    '########################################
                    ' Declare that returned data      
                    '     as our item MasterData 
                    '########################################
                    item.MasterData = dt

                    ' Only a successful fill reaches this point, so failed loads never enter the
                    ' cache and the next call runs the proc again.
                    CacheItemList.Add(item)

                    ' The Finalise calls differ only in which exception argument is filled: a
                    ' SqlException goes in the fifth argument, any other exception in the fourth.
                    item.Finalise(message,
                              connStarted,
                              Nothing,
                              Nothing,
                              Nothing,
                              False)

                Catch sqlEx As SqlClient.SqlException
                    ' SqlException is caught before the general handler so that it reaches
                    ' Finalise in its own argument.
                    item.Finalise(message,
                                  connStarted,
                                  Nothing,
                                  Nothing,
                                  sqlEx,
                                  False)
                Catch ex As Exception
                    item.Finalise(message,
                                  connStarted,
                                  Nothing,
                                  ex,
                                  Nothing,
                                  False)
                Finally
                    ' This runs after success and after failure, so the connection and adapter are
                    ' released whether or not the fill threw.
                    If connx IsNot Nothing Then connx.CloseConn()
                    connx.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns without ApplyLinq or the MaxRows tip. Callers should check
                ' Success before they read MasterData.
                If item.Success = False Then
                    Return item
                End If

            End If

            '--------------------------------
            ' If item was Truncated because
            ' of Maxrows, show helpTipMsg
            '--------------------------------
            If item.IsMaxRows Then
                ' This runs for cache hits as well as fresh loads, so the truncation tip appears
                ' each time a truncated entry is served.
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            '#########################################################################
            ' FINALLY...Call ApplyLinq() to filter 
            '           with current Parameters
            '           (both from CACHE & cueList)
            '#########################################################################

            Return item.ApplyLinq(QualityDescID, TeamRoleID, JobTitleGroupID)

        Finally
            '--------------------------------
            ' Hide wait/progress/hourglass symbol
            '--------------------------------
            Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function
#End Region

#Region "Save"
    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the QualityDescID that the proc writes back. Proc
    ''' and connection errors are recorded in the result, not thrown. Related caches are cleared in
    ''' the Finally block whether the save succeeded or failed, so a partial write is never served
    ''' from memory.
    ''' </summary>
    Public Function Save(QualityDescID As Integer?,
                         TeamRoleID As Integer?,
                         JobTitleGroupID As Integer?,
                         CommsQualityDesc As String,
                         PaperQualityDesc As String,
                         WorkQualityDesc As String
) As Framework.ProcResult

        Dim params As New List(Of SqlClient.SqlParameter)
        Dim message As String = Nothing

        '########################################
        ' Uncomment when you want instant IsBusy feedback 
        '    (will run during the cursor waiting phase on hover, not prior)
        '########################################
        Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' The direction is InputOutput so that the proc can write the ID back. The read after
            ' execution looks for "@QualityDescID", so the name given here must resolve to that
            ' parameter.
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("QualityDescID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, QualityDescID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TeamRoleID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TeamRoleID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobTitleGroupID", Data.SqlDbType.Int, Data.ParameterDirection.Input, JobTitleGroupID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CommsQualityDesc", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, CommsQualityDesc))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PaperQualityDesc", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, PaperQualityDesc))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WorkQualityDesc", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, WorkQualityDesc))

            '--------------------------------
            ' Initialise SaveResult
            '--------------------------------
            Dim result As New Framework.ProcResult With
            {
                .ProcName = "usp_SaveQualityDesc",
                .RootName = "QualityDesc",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE
            }

            '--------------------------------
            ' Show wait/progress/hourglass symbol
            '--------------------------------
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            '--------------------------------
            ' Create & Init Connection Object
            '--------------------------------
            Dim connx As New Framework.Connection

            '--------------------------------
            ' Create & Init CommandObject
            '--------------------------------
            Dim cmdx As SqlClient.SqlCommand

            '--------------------------------
            ' Get Dataset & Return
            '--------------------------------

            Dim connStarted As Long = Date.Now.Ticks
            ' Everything from opening the connection to reading the output sits inside this Try,
            ' so every failure ends in Finalise and the cache clearing still runs.
            Try

                '########################################
                ' Open connection 
                '########################################
                If Not connx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connx.ConnectionError)

                '########################################
                ' Create & Init Command
                '########################################
                cmdx = New SqlClient.SqlCommand
                With cmdx
                    .Connection = connx.Conn
                    .CommandType = Data.CommandType.StoredProcedure
                    .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(BusVar.ProcCaches.usp_SaveQualityDesc)
                    .CommandText = result.ProcName
                    '--------------------------------
                    ' Add Paramters
                    ' Single Paramter Interogation : http://stackoverflow.com/questions/2761803/why-are-there-two-ways-to-access-sqlparameters-in-ordereddictionary
                    '--------------------------------
                    .Parameters.AddRange(params.ToArray)
                    '--------------------------------
                    ' Execute & Close Connection
                    ' i.e. Connection applicable for  
                    '      ExecuteNonQuery is SAVE AND 
                    '      DELETE only
                    '--------------------------------
                    .ExecuteNonQuery()
                End With

                '--------------------------------
                ' Manage a Success
                '   i.e. Assign return value
                '--------------------------------
                If cmdx.Parameters("@QualityDescID").Value Is DBNull.Value Then
                    ' DBNull means the proc did not set the output ID. Throwing here sends the
                    ' call through the general catch, so it is reported as a failure.
                    Throw New Exception("No value was returned for QualityDescID")
                End If
                result.ReturnValue = DirectCast(cmdx.Parameters("@QualityDescID").Value, Integer?)

                result.Finalise(message,
                                connStarted,
                                Nothing,
                                Nothing,
                                Nothing,
                                False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(message,
                                connStarted,
                                Nothing,
                                Nothing,
                                sqlEx,
                                False)
            Catch ex As Exception
                result.Finalise(message,
                                connStarted,
                                Nothing,
                                ex,
                                Nothing,
                                False)
            Finally
                '--------------------------------
                ' Expire / Refurbish caches
                '--------------------------------
                Call CacheExpiry.ExpireSaveRelatedCache()
                ' Closing happens in Finally, so the connection is released after success, SQL
                ' errors and other failures alike.
                If connx IsNot Nothing Then connx.CloseConn()
                connx.Dispose()
            End Try

            '--------------------------------
            ' END ACTIONS
            '--------------------------------
            Return result

            '--------------------------------
            ' END FUNCTION
            '--------------------------------
        Finally
            '--------------------------------
            ' Hide wait/progress/hourglass symbol
            '--------------------------------
            Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Follows the same pattern as Save but has no output value. Errors are recorded in the result,
    ''' not thrown, and related caches are cleared whether the delete succeeded or failed.
    ''' </summary>
    Public Function Delete(QualityDescID As Integer?) As Framework.ProcResult

        Dim params As New List(Of SqlClient.SqlParameter)
        Dim message As String = Nothing

        '########################################
        ' Uncomment when you want instant IsBusy feedback 
        '    (will run during the cursor waiting phase on hover, not prior)
        '########################################
        Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Input only: no ID is read back after the delete.
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("QualityDescID", Data.SqlDbType.Int, Data.ParameterDirection.Input, QualityDescID))

            '--------------------------------
            ' Initialise SaveResult
            '--------------------------------
            Dim result As New Framework.ProcResult With
        {
        .ProcName = "usp_DeleteQualityDesc",
        .RootName = "QualityDesc",
        .Parameters = params,
        .ProcType = Enums.ProcType.DELETE
        }

            '--------------------------------
            ' Show wait/progress/hourglass symbol
            '--------------------------------
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            '--------------------------------
            ' Create & Init Connection Object
            '--------------------------------
            Dim connx As New Framework.Connection

            '--------------------------------
            ' Create & Init CommandObject
            '--------------------------------
            Dim cmdx As SqlClient.SqlCommand

            '--------------------------------
            ' Get Dataset & Return
            '--------------------------------
            Dim connStarted As Long = Date.Now.Ticks
            Try

                '########################################
                ' Open connection 
                '########################################
                If Not connx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connx.ConnectionError)

                '--------------------------------
                ' Create & Init Command
                '--------------------------------
                cmdx = New SqlClient.SqlCommand
                With cmdx
                    .Connection = connx.Conn
                    .CommandType = Data.CommandType.StoredProcedure
                    .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(BusVar.ProcCaches.usp_DeleteQualityDesc)
                    .CommandText = result.ProcName
                    '--------------------------------
                    ' Add Paramters
                    ' Single Paramter Interogation : http://stackoverflow.com/questions/2761803/why-are-there-two-ways-to-access-sqlparameters-in-ordereddictionary
                    '--------------------------------
                    .Parameters.AddRange(params.ToArray)
                    '--------------------------------
                    ' Execute & Close Connection
                    ' i.e. Connection applicable for  
                    '      ExecuteNonQuery is SAVE AND 
                    '      DELETE only
                    '--------------------------------
                    .ExecuteNonQuery()
                End With

                ' Success here means only that the proc ran without error. The affected-row count
                ' from ExecuteNonQuery is not checked, so an ID with no matching row still counts
                ' as success unless the proc raises an error.
                result.Finalise(message,
                           connStarted,
                           Nothing,
                           Nothing,
                           Nothing,
                           False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(message,
                            connStarted,
                            Nothing,
                            Nothing,
                            sqlEx,
                            False)
            Catch ex As Exception
                result.Finalise(message,
                            connStarted,
                            Nothing,
                            ex,
                            Nothing,
                            False)
            Finally
                '--------------------------------
                ' Expire / Refurbish caches
                '--------------------------------
                Call CacheExpiry.ExpireDeleteRelatedCache()
                ' Closing happens in Finally, so the connection is released whatever the proc
                ' outcome.
                If connx IsNot Nothing Then connx.CloseConn()
                connx.Dispose()
            End Try

            '--------------------------------
            ' END ACTIONS
            '--------------------------------
            Return result

            '--------------------------------
            ' END FUNCTION
            '--------------------------------
        Finally
            '--------------------------------
            ' Hide wait/progress/hourglass symbol
            '--------------------------------
            Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function
#End Region

End Class
End Namespace
