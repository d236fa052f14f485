' Runs the ClientPrice_PrevYear stored procedure and keeps the results in an in-memory list of
' CacheItem objects, keyed by the three optional filter IDs. Each Get call first drops expired
' items from the list. It then reuses the cached entry with the latest expiry whose filters all
' match. Only when nothing matches does it open a connection, fill a DataTable, cap it at the
' configured row limit and add it to the list. CacheItem supplies the SQL parameters, and Finalise
' records the timing and any error on the item returned.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Constants.Enums

Namespace DAL.Silos.ClientPrice_PrevYear
Public Class API

    ''' <summary>
    ''' Connection details passed to OpenConn on every database fetch.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cache shared by all Get calls on this API instance; the BlockingCollection lets items be
    ''' taken and re-added while pruning.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPrice_PrevYear"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero matches or duplicate IDs both
    ''' give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Get a list of rows from the given parameters (WARNING - BE SURE ABOUT WHAT YOU ARE DOING WITH NULLS!!!)
    ''' </summary>
    ''' <param name="ProjectComplexityID">Call gets don't restrict on row.IsNull(...) values</param>
    ''' <param name="ProjectTypeID">Call gets don't restrict on row.IsNull(...) values</param>
    ''' <param name="EngagementLetterID">Call gets don't restrict on row.IsNull(...) values</param>
    ''' <returns>CacheItem</returns>
    Public Function [Get](Optional ProjectComplexityID As Nullable(Of Integer) = Nothing, Optional ProjectTypeID As Nullable(Of Integer) = Nothing, Optional EngagementLetterID As Nullable(Of Integer) = Nothing) As CacheItem

        ' Starts as the item to query, and is replaced if a cached item matches.
        Dim oCI As New CacheItem(ProjectComplexityID, ProjectTypeID, EngagementLetterID)

        oCI.ProcName = "usp_GetClientPrice_PrevYear"
        oCI.RootName = "ClientPrice_PrevYear"
        oCI.RootDisplayName = "ClientPrice_PrevYear"

        Dim sMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Count is read once, so each item present at the start is taken once; unexpired items
            ' are re-added and expired ones are dropped.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Latest expiry first, so the freshest matching entry wins.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                ' A truncated item is reused only when all three filters match.
                If item.IsMaxRows Then

                    If Not ExactMatch(item.ProjectComplexityID, ProjectComplexityID) OrElse Not ExactMatch(item.ProjectTypeID, ProjectTypeID) OrElse Not ExactMatch(item.EngagementLetterID, EngagementLetterID) Then
                        Continue For
                    End If
                    oCI = item : Exit For

                End If

                If ExactMatch(item.ProjectComplexityID, ProjectComplexityID) AndAlso ExactMatch(item.ProjectTypeID, ProjectTypeID) AndAlso ExactMatch(item.EngagementLetterID, EngagementLetterID) Then
                    oCI = item : Exit For
                End If
            Next

            ' No cached data was found for these filters, so the database is queried.
            If oCI.MasterData Is Nothing Then

                ' The tick count gives the new item a distinct CacheItemID for CacheExists.
                oCI.CacheItemID = DateTime.Now.Ticks     'Ensure that each call is unique

                oCI.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(PrimaryDTO.ClientPrice_PrevYear)
                oCI.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(PrimaryDTO.ClientPrice_PrevYear)
                oCI.MaxRows = RENNONOR.DataLayer.GetMaxRows(PrimaryDTO.ClientPrice_PrevYear)

                Dim Conn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim dtLastTime As Long = DateTime.Now.Ticks

                oCI.Parameters = oCI.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCI.QueryTimeout, .CommandText = oCI.ProcName}
                    ' SQLParameters builds new parameters on each read, so these are separate from
                    ' the ones stored in Parameters; SqlClient rejects a parameter that another
                    ' command already owns.
                    cmd.Parameters.AddRange(oCI.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
                    ' rows are kept; if MaxRows is Nothing the comparison gives Nothing, so no cap
                    ' applies.
                    If dt.Rows.Count > oCI.MaxRows Then
                        oCI.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(oCI.MaxRows.Value).CopyToDataTable 'And take top values up to MaxRows
                    End If

                    oCI.MasterData = dt

                    ' Only a successful fill is cached; a failure skips this line.
                    CacheItemList.Add(oCI)

                    oCI.Finalise(sMessage, dtLastTime, Nothing, Nothing, Nothing, False)


                Catch ex As SqlException
                    ' SqlException and other exceptions go to different Finalise arguments.
                    oCI.Finalise(sMessage, dtLastTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    oCI.Finalise(sMessage, dtLastTime, Nothing, ex, Nothing, False)
                Finally
                    Conn?.CloseConn() : Conn.Dispose() : da.Dispose()
                End Try

                ' A failed item returns without the max-rows handler, and the outer Finally still
                ' runs.
                If Not oCI.Success Then Return oCI

            End If

            ' Fires for both freshly queried and cached truncated results.
            If oCI.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(oCI)

            Return oCI


        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
