Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ReviewStatus
Public Class API

#Region "API"

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Constructor requires DB credentials relevant to this call.
    ''' <example>
    ''' appDbCredentials = New AppDBCredentials(authenticatedUser)
    ''' Dim result = New ReviewStatus.API(appDbCredentials).Get()
    ''' </example>
    ''' </summary>
    ''' <param name="appDbCredentials"> Encapsulates DB credentials for this call.</param>
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "DAL Cache"

    ''' <summary>
    ''' The list belongs to this API instance, so a new instance starts with an empty cache.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ReviewStatus"

    ''' <summary>
    ''' Determines if a unique cacheItem entry exists in the cacheItemList.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; duplicates give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "PROCEDURES"

    ''' <summary>
    ''' Omitting IsPass gives False, which ApplyLinq treats as no pass filter, so every row is
    ''' returned.
    ''' </summary>
    Public Function [Get](Optional ReviewStatusID As Int32? = Nothing, Optional IsPass As Boolean = Nothing) As CacheItem

        Dim result As New CacheItem(ReviewStatusID, IsPass) With {.ProcName = "usp_GetReviewStatus", .RootName = "ReviewStatus", .RootDisplayName = "ReviewStatus"}
        Dim connectionError As String = Nothing
        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' EXPIRE OLD ITEMS FROM OUR DAL CACHE
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' SEE IF A PREVIOUSLY CALLED MASTER DATA SET EXISTS - ZERO RETURN PARAMETERS 
            ' IF THE CACHE ENTRY EXISTS AND IS NOT EXPIRED WE DO NOT NEED TO ACCESS THE DB
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated set may lack rows, so it is reused only for the exact same ID and
                ' pass flag. Entries are scanned latest-expiry first, so the first match wins.
                If cachedItem.IsMaxRows Then
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ReviewStatusID, ReviewStatusID) AndAlso TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsPass, New Boolean?(IsPass)) Then
                        result = cachedItem
                        Exit For
                    End If
                ElseIf TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ReviewStatusID, ReviewStatusID) AndAlso (Not cachedItem.IsPass OrElse cachedItem.IsPass = IsPass) Then
                    ' The ID matches and the cached set is either unfiltered (IsPass False) or has
                    ' the same flag. An unfiltered set holds every row, so it serves both flags
                    ' and ApplyLinq narrows it afterwards.
                    result = cachedItem

                    Exit For
                End If

            Next

            ' DAL CACHE - CACHE ITEM DOES NOT EXIST OR HAS EXPIRED - MUST RE-QUERY THE DB
            If result.MasterData Is Nothing Then

                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetReviewStatus)
                result.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetReviewStatus)
                result.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetReviewStatus)

                ' CREATE DB CONNECTION FOR THIS REQUEST
                Dim appDbConnection As New TELRAREL.Common.DAL.Framework.Connection
                Dim sqlCmd As SqlCommand
                Dim sqlDa As New SqlDataAdapter
                Dim dt As New DataTable

                Dim startTicks = DateTime.Now.Ticks

                ' CREATE SQL PARAMETERS LIST
                result.Parameters = result.SQLParameters

                Try

                    ' SHOW GLOBAL HOURGLASS
                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not appDbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(appDbConnection.ConnectionError)
                    Else

                        ' EXECUTE THE PROC
                        sqlCmd = New SqlCommand With {.Connection = appDbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        ' SQLParameters builds new SqlParameter objects on each read, since one
                        ' parameter cannot sit in two command collections.
                        sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        ' FILL DATA TABLE FROM ADAPTER
                        sqlDa.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        sqlDa.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count
                        ' Caps the table at MaxRows; e.g. MaxRows 500 with 620 rows keeps the
                        ' first 500. With MaxRows 0, CopyToDataTable throws on the empty sequence
                        ' and the call fails.
                        If rowCount > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()

                        End If

                        result.MasterData = dt
                        ' Only a successful fill reaches this line, so a failed query is never
                        ' cached.
                        CacheItemList.Add(result)

                        ' APPLY FINALISE 
                        result.Finalise(connectionError, startTicks, Nothing, Nothing, Nothing, False)

                    End If

                Catch ex As SqlException
                    ' SQL EXCEPTION HANDLER
                    result.Finalise(connectionError, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(connectionError, startTicks, Nothing, ex, Nothing, False)

                Finally

                    appDbConnection?.CloseConn()
                    appDbConnection.Dispose()
                    sqlDa.Dispose()

                End Try

                ' On failure MasterData stays Nothing, so the item is returned before ApplyLinq.
                If Not result.Success Then Return result

            End If

            ' LOG WHEN WE HIT MAX ROWS FOR APP DIAGNOSTICS
            If result.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            ' ApplyLinq returns a copy, so callers can change the table without altering the
            ' cached entry.
            Return result.ApplyLinq(IsPass)

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


#End Region

End Class
End Namespace
