' Serves the usp_GetDBUser_TeamMemberList result through an in-memory cache keyed by four nullable
' user IDs. API.Get purges expired entries from CacheItemList, then reuses an entry only when all
' four IDs match exactly, and otherwise runs the stored procedure and stores the capped result.
' Unlike a filtered copy, the item returned is the cached instance itself, shared with later
' callers that pass the same IDs. The RENNONOR hourglass callbacks, LastActivityDateTime and
' HandleDALIsMaxRows are touched on each call.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_TeamMemberList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' One cache per API instance, read and rewritten by every Get call; the concurrent collection
    ''' allows parallel takes and adds.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TeamMemberList"

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has this ID. IDs come from Date.Now.Ticks at load
    ''' time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get

            CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

        End Get
    End Property

    ''' <summary>
    ''' Each argument may be Nothing, and Nothing is part of the key, so a call with no arguments
    ''' reuses only an entry also loaded with none.
    ''' </summary>
    Public Function [Get](Optional NewAlternativeLeaveApproverUID As Integer? = Nothing, Optional NewCoachUID As Integer? = Nothing, Optional NewLeaveApproverUID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing) As CacheItem

        'create the cache item and give it a default name so there is always something in the 'cache' to track
        Dim currentCacheItem As New CacheItem(NewAlternativeLeaveApproverUID, NewCoachUID, NewLeaveApproverUID, TeamMemberUID) With {.ProcName = "usp_GetDBUser_TeamMemberList", .RootName = "DBUser_TeamMemberList", .RootDisplayName = "DBUser_TeamMemberList"}
        Dim queryException As String = Nothing

        'keep a tab on the last time the web service got a request
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'clear expired cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Count is captured once when the loop starts, so every existing entry is examined
                ' once. Entries whose ExpiryDateTime has passed are not put back.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'check the cache
            For Each CachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Both branches test the same four-way exact match, so a capped entry and an
                ' uncapped one are reused under identical rules. Entries are tried newest expiry
                ' first.
                If CachedItem.IsMaxRows Then
                    'if stored data is max rows
                    If GeneralHelpers.ExactMatch(CachedItem.NewAlternativeLeaveApproverUID, NewAlternativeLeaveApproverUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.NewCoachUID, NewCoachUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.NewLeaveApproverUID, NewLeaveApproverUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.TeamMemberUID, TeamMemberUID) Then
                        currentCacheItem = CachedItem
                        Exit For
                    End If
                Else
                    'if the stored data is not max rows
                    If GeneralHelpers.ExactMatch(CachedItem.NewAlternativeLeaveApproverUID, NewAlternativeLeaveApproverUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.NewCoachUID, NewCoachUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.NewLeaveApproverUID, NewLeaveApproverUID) AndAlso GeneralHelpers.ExactMatch(CachedItem.TeamMemberUID, TeamMemberUID) Then
                        currentCacheItem = CachedItem
                        Exit For
                    End If
                End If
            Next

            'if there are no cached data
            If currentCacheItem.MasterData Is Nothing Then

                ' Assigned only on a cache miss; a reused entry keeps its original ID.
                currentCacheItem.CacheItemID = Date.Now.Ticks
                currentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDBUser_TeamMemberList)
                currentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDBUser_TeamMemberList)
                currentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDBUser_TeamMemberList)

                'create the database connection
                Using dbConn As New Connection
                    'create the command
                    Dim dbCmd As SqlCommand
                    Using dataAdapter As New SqlDataAdapter

                        Dim tempDataTable As New DataTable
                        Dim dataTableRows As Integer
                        Dim queryStartTicks As Long = Date.Now.Ticks
                        ' Records the parameter values used, rebuilt from the four ID properties.
                        currentCacheItem.Parameters = currentCacheItem.SQLParameters
                        Try
                            RENNONOR.ShowDALHourGlass?.Invoke
                            ' When the open fails, the throw below lands in the general Catch, so
                            ' the failure reaches the caller through Finalise and Success rather
                            ' than as an exception.
                            If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                dbCmd = New SqlCommand With {
                                    .Connection = dbConn.Conn,
                                    .CommandType = System.Data.CommandType.StoredProcedure,
                                    .CommandTimeout = currentCacheItem.QueryTimeout,
                                    .CommandText = currentCacheItem.ProcName
                                }
                                dbCmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)
                                dataAdapter.SelectCommand = dbCmd
                                tempDataTable.BeginLoadData()
                                dataAdapter.Fill(tempDataTable)
                                tempDataTable.EndLoadData()
                                dataTableRows = tempDataTable.Rows.Count
                                ' A MaxRows without a value makes this comparison Nothing, which
                                ' the If treats as False, so nothing is trimmed. With MaxRows 200
                                ' and 250 rows returned, only the first 200 are kept and IsMaxRows
                                ' is set.
                                If dataTableRows > currentCacheItem.MaxRows Then
                                    currentCacheItem.IsMaxRows = True
                                    tempDataTable = tempDataTable.AsEnumerable.Take(currentCacheItem.MaxRows.Value).CopyToDataTable
                                End If
                                currentCacheItem.MasterData = tempDataTable
                                ' Added before Finalise, and only when the fill succeeded, so
                                ' failed queries never enter the cache.
                                CacheItemList.Add(currentCacheItem)
                                currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, Nothing, Nothing, False)
                            Else
                                Throw New Exception(dbConn.ConnectionError)
                            End If
                        Catch ex As SqlException
                            currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            currentCacheItem.Finalise(queryException, queryStartTicks, Nothing, ex, Nothing, False)
                        Finally
                            dbConn?.CloseConn
                        End Try

                    End Using

                    ' Finalise has run on every path by now. On failure the item goes back
                    ' unfinished and the max-rows handler is skipped.
                    If currentCacheItem.Success = False Then
                        Return currentCacheItem 'return early and signal error to calling procedure
                    End If

                End Using

            End If

            ' Called whenever the served entry was capped, whether it came from the cache or the
            ' database. The item then returned is the same object held in CacheItemList, not a
            ' copy.
            If currentCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)

            'return the cached data to the calling procedure
            [Get] = currentCacheItem

        Finally
            ' Always runs, even on a cache hit where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' These four values form the cache key compared in Get and feed the stored procedure's
    ''' parameters.
    ''' </summary>
    Public Property NewAlternativeLeaveApproverUID As Integer?
    Public Property NewCoachUID As Integer?
    Public Property NewLeaveApproverUID As Integer?
    Public Property TeamMemberUID As Integer?

    ''' <summary>
    ''' Builds four Int input parameters from the current property values on every read; a Nothing
    ''' value is passed on as is to ParameterHelper.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("NewAlternativeLeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, NewAlternativeLeaveApproverUID),
                ParameterHelper.CreateParameter("NewCoachUID", SqlDbType.Int, ParameterDirection.Input, NewCoachUID),
                ParameterHelper.CreateParameter("NewLeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, NewLeaveApproverUID),
                ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim TempParams As New List(Of SqlParameter)
            TempParams.AddRange(SQLParameters)
            Return TempParams
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Get uses this to seed the default item, so its key always equals the call's arguments.
    ''' </summary>
    Public Sub New(NewAlternativeLeaveApproverUID As Integer?, NewCoachUID As Integer?, NewLeaveApproverUID As Integer?, TeamMemberUID As Integer?)
        Me.NewAlternativeLeaveApproverUID = NewAlternativeLeaveApproverUID
        Me.NewCoachUID = NewCoachUID
        Me.NewLeaveApproverUID = NewLeaveApproverUID
        Me.TeamMemberUID = TeamMemberUID
    End Sub

End Class

''' <summary>
''' Column names of the procedure's result set for callers reading MasterData rows.
''' </summary>
Public Module Fields

    Public ALTERNATIVELEAVEAPPROVERDISPLAYNAME As String = "ALTERNATIVELEAVEAPPROVERDISPLAYNAME"
    Public ALTERNATIVELEAVEAPPROVERUID As String = "ALTERNATIVELEAVEAPPROVERUID"
    Public COACHDISPLAYNAME As String = "COACHDISPLAYNAME"
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public ISSELECTED As String = "ISSELECTED"
    Public LEAVEAPPROVERDISPLAYNAME As String = "LEAVEAPPROVERDISPLAYNAME"
    Public LEAVEAPPROVERUID As String = "LEAVEAPPROVERUID"
    Public NEWALTERNATIVELEAVEAPPROVERUID As String = "NEWALTERNATIVELEAVEAPPROVERUID"
    Public NEWCOACHUID As String = "NEWCOACHUID"
    Public NEWLEAVEAPPROVERUID As String = "NEWLEAVEAPPROVERUID"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"

End Module

End Namespace
