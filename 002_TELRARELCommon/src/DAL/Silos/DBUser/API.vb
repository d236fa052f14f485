' Wraps three stored procedures for a user record in one class. Get runs a read procedure and
' keeps its results in an in-memory list of cache items. Save and Delete run write procedures and
' then expire related caches. Each method follows the same order: stamp
' RENNONOR.LastActivityDateTime, invoke the show-hourglass callback, open a Connection with the
' constructor's credentials, run the procedure, record the outcome through Finalise, close the
' connection, and hide the hourglass in an outer Finally. Connection and database errors are
' captured on the returned CacheItem or ProcResult rather than thrown, so callers must inspect the
' result.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Framework

Namespace DAL.Silos.DBUser
    ''' <summary>
    ''' The cache belongs to one API instance, since CacheItemList is not Shared, so a second
    ''' instance built with the same credentials starts with an empty cache.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Set once by the constructor and read by every method to open its connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        
        ''' <summary>Client cache of previous data retrievals not yet expired</summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser"

        ''' <summary>Returns a boolean to indicate whether cache contains given item</summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the given CacheItemID, which is
                ' the Ticks value stamped when that item was fetched, not a DBUserID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property
    
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

    
        ''' <summary>
        ''' Returns user rows wrapped in a CacheItem, either reused from the cache or freshly
        ''' fetched; passing Nothing for DBUserID takes the same path as any other value.
        ''' </summary>
        Public Function [Get](Optional [DBUserID] As System.Nullable(Of System.Int32) = Nothing) As CacheItem
            'attempt to find in cache
            Dim resultItem As New CacheItem([DBUserID])
            resultItem.ProcName = "usp_Permissions_GetDBUser"
            resultItem.RootName = "DBUser"
            resultItem.RootDisplayName = "DBUser"
            Dim GetFromCacheProcResult As String = Nothing

            ' Activity is marked before any work, so even a cache hit updates the timestamp.
            RENNONOR.LastActivityDateTime = Now()

            Try
                'remove expired
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now() Then CacheItemList.Add(taken)
                Next

                ' The search runs newest expiry first, so when several cached items match the same
                ' DBUserID, the one that expires last wins. Both branches match the same way, so
                ' an item trimmed by the row limit is reused just like a complete one.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.DBUserID, [DBUserID]) Then
                            resultItem = cachedItem
                            Exit For
                        End If
                    Else
                        'it isn't maxrows so we can return the match even if it hasn't all the rows
                        If GeneralHelpers.ExactMatch(cachedItem.DBUserID, [DBUserID]) Then
                            resultItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' A MasterData of Nothing marks a miss; every item added to the cache below has
                ' its table set, so a matched item skips the database.
                If resultItem.MasterData Is Nothing Then
                    ' The current Ticks become the item's id, which CacheExists compares against.
                    resultItem.CacheItemID = Now().Ticks
                    ' Timeout, expiry and row limit come from per-procedure settings in
                    ' RENNONOR.DataLayer and are looked up again on each miss.
                    resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_GetDBUser)
                    resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_Permissions_GetDBUser)
                    resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_Permissions_GetDBUser)

                    Dim cn As New Connection
                    Dim cm As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Now.Ticks

                    resultItem.Parameters = resultItem.SQLParameters ' copy to caller so params can be inspected on return

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying the connection's
                        ' error text. It lands in the generic catch and is recorded by Finalise
                        ' instead of reaching the caller.
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                        cm = New SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultItem.QueryTimeout,
                            .CommandText = resultItem.ProcName
                        }
                        cm.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                        da.SelectCommand = cm
                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' loads rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' MaxRows is nullable. When it has no value, the comparison yields
                        ' Nothing, which If treats as False, so nothing is trimmed. With MaxRows
                        ' 500 and 520 rows returned, IsMaxRows is set and only the first 500 rows
                        ' are kept and cached.
                        If dt.Rows.Count > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(resultItem.MaxRows.Value).CopyToDataTable()
                        End If
                        resultItem.MasterData = dt
                        ' The item is cached before Finalise runs, so a fetched table is in the
                        ' list even though timing and status are recorded afterwards.
                        CacheItemList.Add(resultItem)
                        resultItem.Finalise(GetFromCacheProcResult, startTicks, Nothing, Nothing, Nothing, False)
                    Catch exSQL As SqlException
                        resultItem.Finalise(GetFromCacheProcResult, startTicks, Nothing, Nothing, exSQL, False)
                    Catch ex As Exception
                        resultItem.Finalise(GetFromCacheProcResult, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection is closed and disposed whether or not the fetch
                        ' succeeded.
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' Failed fetches return before the max-rows handler runs, and the outer
                    ' Finally still hides the hourglass.
                    If Not resultItem.Success Then
                        Return resultItem ' if problem getting data then send back now
                    End If
                End If

                ' This also fires for a cache hit on an item trimmed by an earlier fetch, so the
                ' handler can see the same item on repeated calls.
                If resultItem.IsMaxRows Then
                    Call RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
                End If

                Return resultItem
            Finally
                ' Runs on every return path, including the early failure return and cache hits
                ' where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    
        ''' <summary>
        ''' Writes one user through the save procedure and returns a ProcResult whose ReturnValue is
        ''' the DBUserID the procedure hands back.
        ''' </summary>
        Public Function Save([DBUserID] As System.Nullable(Of System.Int32), _
        [EmailAddress] As String, _
        [IsActive] As System.Boolean, _
        [UserInitials] As String, _
        [UserName] As String, _
        [UserRoleID] As System.Nullable(Of System.Int32), _
        [PhoneNo] As String, _
        [JobTitleID] As System.Nullable(Of System.Int32), _
        [LeaveApproverUID] As System.Nullable(Of System.Int32), _
        [LocationID] As System.Nullable(Of System.Int32), _
        [UserGroupID] As System.Nullable(Of System.Int32), _
        [WorkingHours] As System.Nullable(Of System.Int32), _
        [WorkPatternID] As System.Nullable(Of System.Int32), _
        [CCHReportName] As String, _
        [CoachUID] As System.Nullable(Of System.Int32), _
        [DisplayName] As String, _
        [EndDate] As System.Nullable(Of Date), _
        [StartDate] As System.Nullable(Of Date), _
        [AlternativeLeaveApproverUID] As System.Nullable(Of System.Int32), _
        [HasTwoFactor] As System.Boolean, _
        [CAFNo] As String, _
        [CPANo] As String, _
        [PTINNo] As String, _
        Optional ClientID As System.Nullable(Of System.Int32) = Nothing) As ProcResult
            Dim SQLParameters As New List(Of SqlParameter)
            Dim SaveProcResult As String = Nothing

            RENNONOR.LastActivityDateTime = Now()

            Try
                ' DBUserID is the only InputOutput parameter; the procedure's value for it is read
                ' back after execution.
                SQLParameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, [DBUserID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, [EmailAddress]))
                SQLParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, [IsActive]))
                SQLParameters.Add(ParameterHelper.CreateParameter("UserInitials", SqlDbType.VarChar, ParameterDirection.Input, [UserInitials]))
                SQLParameters.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, [UserName]))
                SQLParameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, [UserRoleID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, [PhoneNo]))
                SQLParameters.Add(ParameterHelper.CreateParameter("JobTitleID", SqlDbType.Int, ParameterDirection.Input, [JobTitleID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("LeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, [LeaveApproverUID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, [LocationID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("UserGroupID", SqlDbType.Int, ParameterDirection.Input, [UserGroupID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("WorkingHours", SqlDbType.Int, ParameterDirection.Input, [WorkingHours]))
                SQLParameters.Add(ParameterHelper.CreateParameter("WorkPatternID", SqlDbType.Int, ParameterDirection.Input, [WorkPatternID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("CCHReportName", SqlDbType.VarChar, ParameterDirection.Input, [CCHReportName]))
                SQLParameters.Add(ParameterHelper.CreateParameter("CoachUID", SqlDbType.Int, ParameterDirection.Input, [CoachUID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, [DisplayName]))
                SQLParameters.Add(ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, [EndDate]))
                SQLParameters.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, [StartDate]))
                SQLParameters.Add(ParameterHelper.CreateParameter("AlternativeLeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, [AlternativeLeaveApproverUID]))
                SQLParameters.Add(ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, [HasTwoFactor]))
                SQLParameters.Add(ParameterHelper.CreateParameter("CAFNo", SqlDbType.VarChar, ParameterDirection.Input, [CAFNo]))
                SQLParameters.Add(ParameterHelper.CreateParameter("CPANo", SqlDbType.VarChar, ParameterDirection.Input, [CPANo]))
                SQLParameters.Add(ParameterHelper.CreateParameter("PTINNo", SqlDbType.VarChar, ParameterDirection.Input, [PTINNo]))
                
                Dim SaveProcresult_ As New ProcResult()
                SaveProcresult_.ProcName = "usp_Permissions_SaveDBUser"
                SaveProcresult_.RootName = "DBUser"
                SaveProcresult_.Parameters = SQLParameters
                SaveProcresult_.ProcType = Enums.ProcType.SAVE

                ' Shown before the Try that opens the connection, so the outer Finally hides it
                ' even when opening fails.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim startTicks As Long = Now.Ticks
                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                    Dim cm As New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_SaveDBUser),
                        .CommandText = SaveProcresult_.ProcName
                    }
                    cm.Parameters.AddRange(SQLParameters.ToArray)
                    cm.ExecuteNonQuery()
                    ' The lookup by "@DBUserID" relies on CreateParameter naming the parameter
                    ' with an @ prefix. A DBNull output is treated as a failure and recorded
                    ' through the generic catch.
                    If cm.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")
                    SaveProcresult_.ReturnValue = cm.Parameters("@DBUserID").Value
                    ' The web cache expiry record is written only outside the web host, and only
                    ' after the procedure and the output check have succeeded.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_Permissions_SaveDBUser)
                    SaveProcresult_.Finalise(SaveProcResult, startTicks, Nothing, Nothing, Nothing, False)
                Catch exSQL As SqlException
                    SaveProcresult_.Finalise(SaveProcResult, startTicks, Nothing, Nothing, exSQL, False)
                Catch ex As Exception
                    SaveProcresult_.Finalise(SaveProcResult, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches are expired whether the save succeeded or failed, before the
                    ' connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return SaveProcresult_

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    
        ''' <summary>
        ''' Deletes through the delete procedure. Unlike Save, DBUserID is input only and no
        ''' ReturnValue is set.
        ''' </summary>
        Public Function Delete([DBUserID] As System.Nullable(Of System.Int32), Optional ClientID As System.Nullable(Of System.Int32) = Nothing) As ProcResult
            Dim SQLParameters As New List(Of SqlParameter)
            Dim DeleteProcResult As String = Nothing

            RENNONOR.LastActivityDateTime = Now()

            Try
                SQLParameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, [DBUserID]))
                
                Dim DeleteProcresult_ As New ProcResult()
                DeleteProcresult_.ProcName = "usp_Permissions_DeleteDBUser"
                DeleteProcresult_.RootName = "DBUser"
                DeleteProcresult_.Parameters = SQLParameters
                DeleteProcresult_.ProcType = Enums.ProcType.DELETE

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim startTicks As Long = Now.Ticks
                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                    Dim cm As New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_DeleteDBUser),
                        .CommandText = DeleteProcresult_.ProcName
                    }
                    cm.Parameters.AddRange(SQLParameters.ToArray)
                    ' The affected-row count is discarded, so deleting an id that matches no row
                    ' follows the same path as any other completion.
                    cm.ExecuteNonQuery()
                    ' As in Save, the web cache expiry record is written only outside the web host
                    ' and only after the procedure ran without error.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_Permissions_DeleteDBUser)
                    DeleteProcresult_.Finalise(DeleteProcResult, startTicks, Nothing, Nothing, Nothing, False)
                Catch exSQL As SqlException
                    DeleteProcresult_.Finalise(DeleteProcResult, startTicks, Nothing, Nothing, exSQL, False)
                Catch ex As Exception
                    DeleteProcresult_.Finalise(DeleteProcResult, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' As in Save, related caches are expired in the Finally, so they are cleared
                    ' even when the delete fails.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return DeleteProcresult_

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

End Namespace
