' Reads engagement letters through a per-instance cache and saves them, both by running stored
' procedures over a connection opened from the credentials given to the constructor. Get first
' drops expired entries and then reuses the cached entry whose EngagementLetterID matches. Only on
' a miss does it fill a DataTable from usp_GetEngagementLetter, cap it at MaxRows and add it to
' CacheItemList. Save runs usp_SaveEngagementLetter, reads the ID back from the output parameter
' and clears the related caches through CacheExpiry, so later Get calls query afresh. Both methods
' stamp RENNONOR.LastActivityDateTime and wrap their work in the hourglass show and hide
' callbacks.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EngagementLetter
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of fetched results. A default BlockingCollection keeps items in FIFO
    ''' order, and the expiry loop in Get relies on that to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EngagementLetter"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' True only when exactly one cached item carries this CacheItemID, so both zero matches and
    ''' several matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Dim i = 0

            i = (From item In CacheItemList Where item.CacheItemID = id).Count
            Return (i = 1)
        End Get
    End Property

    Public Function [Get](Optional EngagementLetterID As Integer? = Nothing) As CacheItem

        '//expire old cache items
        For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            ' Each pass takes the oldest item and re-adds it only if it has not expired, so after
            ' Count passes every live item is back. With three items of which one is past its
            ' ExpiryDateTime, two remain. A failed TryTake short-circuits AndAlso, so Nothing is
            ' never re-added.
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        Dim cacheitem As New CacheItem(EngagementLetterID)
        cacheitem.ProcName = "usp_GetEngagementLetter"
        cacheitem.RootName = "EngagementLetter"
        cacheitem.RootDisplayName = "EngagementLetter"

        Dim exitMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Latest-expiring entries are checked first, so when several share an ID the freshest
            ' wins. Both branches take the first entry whose EngagementLetterID passes ExactMatch.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Not item.EngagementLetterID.ExactMatch(EngagementLetterID) Then Continue For
                    cacheitem = item
                    Exit For
                Else
                    If item.EngagementLetterID.ExactMatch(EngagementLetterID) Then
                        cacheitem = item
                        Exit For
                    End If
                End If
            Next

            ' On a miss, the item built above reaches this test. Entries in the list already had
            ' MasterData assigned before they were added.
            If cacheitem.MasterData Is Nothing Then
                cacheitem.CacheItemID = Date.Now.Ticks
                cacheitem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcItems.[usp_GetEngagementLetter])
                cacheitem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcItems.[usp_GetEngagementLetter])
                cacheitem.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcItems.[usp_GetEngagementLetter])


                Dim dba As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dtMasterData As New DataTable

                Dim startTick = Date.Now.Ticks
                cacheitem.Parameters = cacheitem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    '//make sure the database connection opened successfully
                    If Not dba.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dba.ConnectionError)

                    '//create a command object
                    cmd = New SqlCommand With {
                        .Connection = dba.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheitem.QueryTimeout,
                        .CommandText = cacheitem.ProcName
                    }

                    '//add parameters to command, which will be passed to the stored procedure
                    cmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray())

                    '//add the command to the dataapter
                    da.SelectCommand = cmd

                    '//fill the data table with data from the stored procedure
                    dtMasterData.BeginLoadData()
                    da.Fill(dtMasterData)
                    dtMasterData.EndLoadData()

                    Dim rowsReturned = dtMasterData.Rows.Count
                    Dim maxRows = cacheitem.MaxRows
                    ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows are kept. That flag later fires HandleDALIsMaxRows.
                    If rowsReturned > maxRows Then
                        cacheitem.IsMaxRows = True
                        dtMasterData = dtMasterData.AsEnumerable().Take(maxRows).CopyToDataTable()
                    End If

                    '//return result
                    cacheitem.MasterData = dtMasterData
                    ' Added only after a successful fill, so a failed query is never cached and
                    ' the next Get tries the database again.
                    CacheItemList.Add(cacheitem)

                    cacheitem.Finalise(exitMessage, startTick)
                Catch sqlEx As SqlException
                    cacheitem.Finalise(exitMessage, startTick, sqlException:=sqlEx)
                Catch ex As Exception
                    cacheitem.Finalise(exitMessage, startTick, ex:=ex)
                Finally
                    If dba IsNot Nothing Then dba.CloseConn()
                    dba.Dispose()
                    da.Dispose()
                End Try

                '//return the result
                If Not cacheitem.Success Then Return cacheitem
            End If


            ' A failed fetch has already returned above, so this callback fires for successful
            ' fetches and for cache hits whose item was truncated.
            If cacheitem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
            End If

            Return cacheitem

        Finally
            ' Runs on every exit, cache hits included, although the show callback is invoked only
            ' on the fetch path.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    '//save
    Public Function Save(CurrencyID As Integer?, EngagementLetterID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of Sqlparameter)
        Dim exitMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            ' InputOutput so the procedure can send back the saved ID. When Nothing is passed and
            ' the procedure writes back 42, then 42 becomes ReturnValue below.
            params.Add(ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.InputOutput, EngagementLetterID))

            Dim procResult As New ProcResult
            procResult.ProcName = "usp_SaveEngagementLetter"
            procResult.RootName = "EngagementLetter"
            procResult.Parameters = params
            procResult.ProcType = Constants.Enums.ProcType.SAVE


            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim dba As New Framework.Connection
            Dim cmd As SqlCommand
            Dim startTick = Date.Now.Ticks

            Try

                '//make sure the database connection opened successfully
                If Not dba.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dba.ConnectionError)

                '//create a command object
                cmd = New SqlCommand With {
                    .Connection = dba.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcItems.[usp_SaveEngagementLetter]),
                    .CommandText = procResult.ProcName
                }

                '//add parameters to command, which will be passed to the stored procedure
                cmd.Parameters.AddRange(params.ToArray())

                cmd.ExecuteNonQuery()

                '//return identity value
                If cmd.Parameters("@EngagementLetterID").Value Is DBNull.Value Then Throw New Exception("No value was returned for EngagementLetterID")
                ' DBNull is turned into an exception above so that the generic Catch records it.
                ' DirectCast needs the boxed Integer that an SqlDbType.Int parameter holds.
                procResult.ReturnValue = DirectCast(cmd.Parameters("@EngagementLetterID").Value, Integer)

                '//return the result
                procResult.Finalise(exitMessage, startTick)
            Catch sqlEx As SqlException
                procResult.Finalise(exitMessage, startTick, sqlException:=sqlEx)
            Catch ex As Exception
                procResult.Finalise(exitMessage, startTick, ex:=ex)
            Finally
                ' Clears the related caches whether the save succeeded or failed, and does so
                ' before the connection closes.
                CacheExpiry.ExpireSaveRelatedCache()
                If dba IsNot Nothing Then dba.CloseConn()
                dba.Dispose()
            End Try

            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class
End Namespace
