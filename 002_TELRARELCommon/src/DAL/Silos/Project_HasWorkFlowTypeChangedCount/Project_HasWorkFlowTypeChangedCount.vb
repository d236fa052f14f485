' Serves the workflow-type-changed count query through an in-memory cache keyed by the ClientID
' and NewOfficeID filters. Get first drops expired items and then looks for a cached item whose
' filters match. Only when none is found does it run the stored procedure, cap the rows at
' MaxRows, cache the item and finalise it with its timing and any error. Shared RENNONOR hooks
' show and hide a busy indicator and are told when a result was truncated.
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_HasWorkFlowTypeChangedCount
Public Class CacheExpiry
End Class

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Items are added only after a fill succeeds, and each Get removes the expired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Project_HasWorkFlowTypeChangedCount"

    ''' <summary>
    ''' Default indexed property. It is True only when exactly one cached item has this ID, so two
    ''' items that share a tick ID give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    ''' <summary>
    ''' Returns a matching cached item or a newly loaded one. When a load fails, the request is
    ''' returned unsuccessful and is not cached.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing, Optional NewOfficeID As Integer? = Nothing) As CacheItem

        Dim request As New CacheItem(ClientID, NewOfficeID)
        request.ProcName = "usp_GetProject_HasWorkFlowTypeChangedCount"
        request.RootName = "Project_HasWorkFlowTypeChangedCount"
        request.RootDisplayName = "Project_HasWorkFlowTypeChangedCount"

        Dim CallerDetails As String = Nothing

        ' Recorded on every call, including cache hits.
        RENNONOR.LastActivityDateTime = Date.Now

        '**************************************************************************************************************************************************************************************************

        Try

            '=== REMOVE EXPIRED CACHE ITEMS ====================================================================================================

            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Takes each item out once and puts back only the unexpired ones. Count is read
                ' once, and the default backing queue is FIFO, so re-added items are not examined
                ' again.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items with the latest expiry come first, so the freshest match wins, whether or not
            ' it was truncated.
            For Each i In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                '=== RESOLVE MAXROWS ===============================================================================================================

                If i.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(i.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(i.NewOfficeID, NewOfficeID) Then
                        ' The cached item already has MasterData, so the load below is skipped.
                        request = i
                        Exit For
                    Else
                        Continue For

                    End If

                End If

                If GeneralHelpers.ExactMatch(i.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(i.NewOfficeID, NewOfficeID) Then
                    request = i
                    Exit For

                End If

            Next

            ' Only a cache miss reaches this point, because a new request has no data.
            If request.MasterData Is Nothing Then

                '==================================================================================================================================


                request.CacheItemID = Date.Now.Ticks

                ' Timeout, expiry and row cap are settings looked up for this procedure.
                request.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_HasWorkFlowTypeChangedCount)

                request.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_HasWorkFlowTypeChangedCount)

                request.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_HasWorkFlowTypeChangedCount)

                Dim dbConnection As New Connection
                Dim dbCMD As SqlCommand
                Dim dbDA As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                request.Parameters = request.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception so that the general Catch finalises it.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    dbCMD = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = request.QueryTimeout, .CommandText = request.ProcName}
                    dbCMD.Parameters.AddRange(request.SQLParameters.ToArray)
                    dbDA.SelectCommand = dbCMD

                    ' Suspends notifications and index upkeep while Fill loads the rows.
                    dt.BeginLoadData()
                    dbDA.Fill(dt)
                    dt.EndLoadData()

                    Dim dtRowCount As Integer = dt.Rows.Count
                    ' If MaxRows is Nothing, the comparison yields Nothing and no cap applies.
                    ' With MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows becomes
                    ' True.
                    If dtRowCount > request.MaxRows Then
                        request.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(request.MaxRows.Value).CopyToDataTable
                    End If

                    request.MasterData = dt
                    CacheItemList.Add(request)

                    request.Finalise(CallerDetails, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SQL errors and other errors go to different Finalise arguments.
                    request.Finalise(CallerDetails, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    request.Finalise(CallerDetails, startTicks, Nothing, ex, Nothing, False)

                Finally

                    ' Runs whether or not the open succeeded.
                    If Not dbConnection Is Nothing Then
                        dbConnection.CloseConn()
                    End If

                    dbConnection.Dispose()
                    dbDA.Dispose()

                End Try

                ' A failure returns before the max-rows hook.
                If Not request.Success Then
                    Return request

                End If
                '==================================================================================================================================

            End If

            ' Fires both for a new truncated load and for a truncated cached item.
            If request.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(request)
            End If

            Return request


        Finally
            ' Always runs, even on cache hits where the indicator was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
