Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.Location
''' <summary>
''' Serves Location from an in-memory cache and runs its stored procedure only when no cached item can answer the request.
''' </summary>
Public Class API

    ''' <summary>
    ''' Set once in the constructor and used for every connection that Get, Save and Delete open, so
    ''' each instance talks to the database it was built with.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Each instance has its own store of loaded items. BlockingCollection lets concurrent Get
    ''' calls take and add entries without extra locking, and Get's expiry sweep takes entries out
    ''' and puts the unexpired ones back.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. IDs are the tick counts taken when each
    ''' item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counting, rather than testing for any match, means an ID held by two items reads as
            ' False, for example two loads stamped with the same tick count.
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' IsActive defaults to False and LocationID to Nothing. Both go into the new CacheItem and
    ''' into ApplyLinq, but only LocationID is weighed when picking a cached item.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False, Optional LocationID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(IsActive, LocationID)
        result.ProcName = "usp_GetLocation"
        result.RootName = "Location"
        result.RootDisplayName = "Location"

        ' Get does no user lookup, so this stays Nothing and every Finalise call below receives no
        ' user name.
        Dim securityUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Expired items are removed before the lookup.
            For n = 1 To CacheItemList.Count
                ' The loop count is read once. With the default queue order, entries come off the
                ' front and go to the back, so one sweep visits each entry once. An entry whose
                ' ExpiryDateTime is at or before now is not put back: with 4 entries and 1
                ' expired, 3 remain.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items with the latest expiry are tried first, so the most recently loaded match
            ' wins. A truncated item serves only identical parameters.
            For Each item In (From ci In CacheItemList
                                Order By ci.ExpiryDateTime Descending)
                ' A truncated item lacks the rows beyond MaxRows, so it is used only when
                ' ExactMatch pairs its LocationID with the requested one.
                If item.IsMaxRows Then
                    If (Not GeneralHelpers.ExactMatch(item.LocationID, LocationID)) Then
                        Continue For
                    End If
                Else
                    ' An untruncated item loaded with no LocationID can serve any request, and
                    ' ApplyLinq narrows it. One loaded for a LocationID serves only a matching
                    ' request, so an item for 3 is skipped when 5 is asked for. IsActive is not
                    ' compared here.
                    If item.LocationID.HasValue AndAlso (Not GeneralHelpers.ExactMatch(item.LocationID, LocationID)) Then
                        Continue For
                    End If
                End If
                ' From here result is the shared cached instance and not a copy; ApplyLinq makes
                ' the copy at the end.
                result = item
                Exit For
            Next

            ' A fresh CacheItem has no MasterData, so reaching this block means no cached item
            ' matched.
            If result.MasterData Is Nothing Then

                ' The load time in ticks becomes the ID that CacheExists looks up; a load 1 ms
                ' later gets an ID 10,000 higher.
                result.CacheItemID = Date.Now.Ticks
                ' All three settings come from the usp_GetLocation key, so a change of procedure
                ' means changing the key in each.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetLocation)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetLocation)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetLocation)
                Dim cn As New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' Taken before the connection opens and passed to every Finalise call below,
                ' whether the load succeeds or fails.
                Dim enterDateTime = Date.Now.Ticks
                ' Parameters keeps a list read from SQLParameters for the result; the command
                ' below reads SQLParameters again for its own collection.
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' OpenConn reports failure by returning False, so its ConnectionError is
                    ' thrown to reach the general Catch and become a failed result.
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
                    ' Fill loads, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' A Nothing MaxRows makes the comparison Nothing, which If treats as False, so
                    ' nothing is cut. With MaxRows 200 and 250 rows, the first 200 are kept and
                    ' IsMaxRows is set. A MaxRows of 0 with any rows leaves Take empty, and
                    ' CopyToDataTable then throws, which ends in the general Catch.
                    If (dt.Rows.Count > result.MaxRows) Then
                        result.IsMaxRows = True
                        dt = (From row In dt).Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' The item is cached only after the fill succeeds.
                    CacheItemList.Add(result)
                    ' Success is recorded on the same object that now sits in the cache.
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    ' SqlException is caught before Exception; Finalise takes the SQL error in its
                    ' fifth slot and any other error in its fourth.
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, sqlException, False)
                Catch ex As Exception
                    result.Finalise(securityUserName, enterDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' Closing and disposing run whether the load succeeded or threw.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try
                ' A failed load returns the unfiltered, uncached item before the max-rows handler
                ' and ApplyLinq run.
                If Not result.Success Then
                    Return result
                End If
            End If

            If result.IsMaxRows Then
                ' The handler gets the item itself, which on a cache hit is the shared cached
                ' instance.
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' The caller receives a new CacheItem with its own table, filtered to the requested
            ' values.
            Return result.ApplyLinq(IsActive, LocationID)
        Finally
            ' Runs on every exit, whether from a cache hit, a load or the early failure return.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one Location row. Passing a LocationID means modify; Nothing means insert. The
    ''' procedure hands back the saved ID through the InputOutput parameter.
    ''' </summary>
    Public Function Save(DefaultLeaveAllowance As Integer?, DefaultWorkPatternID As Integer?, IsActive As Boolean, LocationID As Integer?, LocationName As String, DefaultSickLeaveAllowance As Integer?, TimeZoneID As Integer?) As ProcResult

        Dim parameterList As New List(Of SqlParameter)
        Dim userName As String = Nothing
        ' For an Integer? value, IsNot Nothing is true only when it has a value, so an ID of 0
        ' still counts as a modify.
        Dim isModify As Boolean = LocationID IsNot Nothing
        ' The global setting is only the default; when a WebUID is given, the user's own
        ' HASCHANGELOG flag replaces it.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' The same parameter carries the ID in and the saved ID out. It is read back later by
            ' the name "@LocationID", so the two names must stay in step.
            parameterList.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.InputOutput, LocationID))
            parameterList.Add(ParameterHelper.CreateParameter("LocationName", SqlDbType.VarChar, ParameterDirection.Input, LocationName))
            parameterList.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameterList.Add(ParameterHelper.CreateParameter("DefaultLeaveAllowance", SqlDbType.Int, ParameterDirection.Input, DefaultLeaveAllowance))
            parameterList.Add(ParameterHelper.CreateParameter("DefaultSickLeaveAllowance", SqlDbType.Int, ParameterDirection.Input, DefaultSickLeaveAllowance))
            parameterList.Add(ParameterHelper.CreateParameter("DefaultWorkPatternID", SqlDbType.Int, ParameterDirection.Input, DefaultWorkPatternID))
            parameterList.Add(ParameterHelper.CreateParameter("TimeZoneID", SqlDbType.Int, ParameterDirection.Input, TimeZoneID))

            Dim procResult As New ProcResult With {
                .ProcName = "usp_SaveLocation",
                .RootName = "Location",
                .Parameters = parameterList,
                .ProcType = Enums.ProcType.SAVE
            }


            ' Shown once for the whole save; the outer Finally hides it on every exit, including
            ' the early return after a failed read.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLog As New ChangeLogHelper(isModify)
            ' For an insert these stay Nothing, so each Compare below sees Nothing as the old
            ' value.
            Dim existingLocationID As Integer? = Nothing
            Dim existingLocationName As String = Nothing
            Dim existingIsActive As Boolean? = Nothing
            Dim existingDefaultLeaveAllowance As Integer? = Nothing
            Dim existingDefaultSickLeaveAllowance As Integer? = Nothing
            Dim existingDefaultWorkPatternID As Integer? = Nothing
            Dim existingTimeZoneID As Integer? = Nothing
            If hasChangeLog Then
                If isModify Then
                    ' The current row is read through the data layer's Location Get before
                    ' anything is written, so the log compares against stored values.
                    Dim existing = RENNONOR.DataLayer.Location.Get(False, LocationID)
                    ' A failed read stops the save before any database write and returns that
                    ' read's error.
                    If Not existing.Success Then
                        procResult.Finalise(userName, Nothing, existing.ExtendedErrorMessage)
                        Return procResult
                    End If
                    ' If no row comes back, the old values stay Nothing and the comparison reads
                    ' like an insert. Only the first row is used.
                    If GeneralHelpers.IsNotEmpty(existing.Data) Then
                    existingLocationID = existing.Data.Rows(0).Field(Of Integer?)(Fields.LOCATIONID)
                    existingLocationName = existing.Data.Rows(0).Field(Of String)(Fields.LOCATIONNAME)
                    existingIsActive = existing.Data.Rows(0).Field(Of Boolean?)(Fields.ISACTIVE)
                    existingDefaultLeaveAllowance = existing.Data.Rows(0).Field(Of Integer?)(Fields.DEFAULTLEAVEALLOWANCE)
                    existingDefaultSickLeaveAllowance = existing.Data.Rows(0).Field(Of Integer?)(Fields.DEFAULTSICKLEAVEALLOWANCE)
                    existingDefaultWorkPatternID = existing.Data.Rows(0).Field(Of Integer?)(Fields.DEFAULTWORKPATTERNID)
                    existingTimeZoneID = existing.Data.Rows(0).Field(Of Integer?)(Fields.TIMEZONEID)
                    End If
                End If
                ' Every field is compared, including LocationID, which on an insert is Nothing on
                ' both sides.
                changeLog.Compare("LocationID", LocationID, existingLocationID)
                changeLog.Compare("LocationName", LocationName, existingLocationName)
                ' The cast gives both sides the same Boolean? type for Compare.
                changeLog.Compare("IsActive", CType(IsActive, Boolean?), existingIsActive)
                changeLog.Compare("DefaultLeaveAllowance", DefaultLeaveAllowance, existingDefaultLeaveAllowance)
                changeLog.Compare("DefaultSickLeaveAllowance", DefaultSickLeaveAllowance, existingDefaultSickLeaveAllowance)
                changeLog.Compare("DefaultWorkPatternID", DefaultWorkPatternID, existingDefaultWorkPatternID)
                changeLog.Compare("TimeZoneID", TimeZoneID, existingTimeZoneID)
            End If

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                ' The timeout comes from the usp_SaveLocation setting, not from the read
                ' procedure's setting.
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveLocation),
                    .CommandText = procResult.ProcName
                }
                cmd.Parameters.AddRange(parameterList.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull output means the procedure set no ID. Throwing sends control to the
                ' general Catch, so the result reports failure and no expiry record is written.
                If cmd.Parameters("@LocationID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for LocationID")
                End If
                ' The saved ID, new or existing, becomes the result's ReturnValue, which the
                ' change log below also uses.
                procResult.ReturnValue = cmd.Parameters("@LocationID").Value
                ' DBWebCacheExpiry.Save is called with the save procedure's key only outside web
                ' mode. It runs before Finalise, so an exception here turns the result into a
                ' failure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveLocation)
                procResult.Finalise(userName, startTicks)
            Catch ex As SqlException
                ' The commas skip optional arguments so the SqlException lands in the fifth slot,
                ' matching Get's calls.
                procResult.Finalise(userName, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(userName, startTicks, , ex)
            Finally
                ' Related caches are expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The action code is 2 for a modify and 1 for an insert.
                If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
                    ' Logged only after a successful save that has changes. The name is read back
                    ' with Get(False, ReturnValue) after the related caches are expired; SafeRows
                    ' with ?. gives a Nothing name when no row is found.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isModify, 2, 1), changeLog.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Location.Get(False, procResult.ReturnValue).Data, 0)?.Field(Of String)(Fields.LOCATIONNAME), Nothing, Nothing, 17810, Nothing, Nothing)
                End If
                ' In this Finally the change log is written before the connection closes.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one Location row. When the change log is on, the row is read first so its values can be
    ''' logged after the delete.
    ''' </summary>
    Public Function [Delete](LocationID As Integer?) As ProcResult

        Dim parameterList As New List(Of SqlParameter)
        Dim userName As String = Nothing
        ' Read once, so the setting cannot change between the pre-read and the log write within
        ' this call.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Input only: the delete returns no ID, so the log uses the caller's LocationID.
            parameterList.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))

            Dim procResult As New ProcResult With {
                .ProcName = "usp_DeleteLocation",
                .RootName = "Location",
                .Parameters = parameterList,
                .ProcType = Enums.ProcType.DELETE
            }


            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLog As New ChangeLogHelper(False, True, False)
            Dim existing As CacheItem = Nothing
            Dim itemName As String = Nothing
            ' The row has to be read before the procedure runs; afterwards there is nothing left to
            ' describe in the change log.
            If hasChangeLog Then
                ' Read with IsActive False and the given ID before anything is deleted.
                existing = RENNONOR.DataLayer.Location.Get(False, LocationID)
                ' A failed read aborts before the delete runs.
                If Not existing.Success Then
                    procResult.Finalise(userName, Nothing, existing.ExtendedErrorMessage)
                    Return procResult
                End If
                ' With no row found, nothing is compared and itemName stays Nothing, so only
                ' HasChanges decides whether a log entry follows.
                If GeneralHelpers.IsNotEmpty(existing.Data) Then
                    ' Nothing is passed as the new value against the stored ID, describing the row
                    ' going away.
                    changeLog.Compare("LocationID", CType(Nothing, Integer?), existing.Data.Rows(0).Field(Of Integer?)(Fields.LOCATIONID))
                    itemName = existing.Data.Rows(0).Field(Of String)(Fields.LOCATIONNAME)
                End If
            End If

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                ' The timeout comes from the usp_DeleteLocation setting.
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteLocation),
                    .CommandText = procResult.ProcName
                }
                cmd.Parameters.AddRange(parameterList.ToArray)
                ' No output is checked, so success means only that no exception was raised.
                cmd.ExecuteNonQuery()

                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteLocation)
                ' The action code 3 marks a delete.
                If hasChangeLog AndAlso changeLog.HasChanges Then
                    ' Logging runs inside the Try before Finalise, so an exception from
                    ' ChangeLog.Save is reported as the delete's failure. The ID comes from the
                    ' caller and the name from the pre-read.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changeLog.ChangeText, LocationID, itemName, Nothing, Nothing, 17783, Nothing, Nothing)
                End If
                procResult.Finalise(userName, startTicks)
            Catch ex As SqlException
                procResult.Finalise(userName, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(userName, startTicks, , ex)
            Finally
                ' Related caches are expired whether the delete succeeded or failed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult
        Finally
            ' Hides the hourglass on every exit, including the early return when the pre-read
            ' fails.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
