' Keeps QuestionInfoStatus rows from the usp_GetQuestionInfoStatus stored procedure in a
' per-instance cache of expiring entries. Get works in fixed stages. It records activity and
' removes entries past their expiry. It then either returns the latest-expiring entry or queries
' the database with the credentials from the constructor. The query result is capped at MaxRows,
' stored and finalised. A caller is told of failure through the returned item's Success, and the
' UI hooks show and hide the hourglass around the work.
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.QuestionInfoStatus

    ''' <summary>
    ''' QuestionInfoStatus API
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Given once in the constructor and read for every database connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Starts empty; entries are added only after a successful fill and removed only by the
        ''' expiry pass in Get.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "QuestionInfoStatus"

        ''' <summary>
        ''' CacheExists
        ''' </summary>
        ''' <param name="id">Cache Item ID</param>
        ''' <returns>Whether Cahce Item Exists</returns>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Scans all entries and requires exactly one match, so two entries sharing a tick
                ' ID report False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <inheritdoc />
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' QuestionInfoStatus Get
        ''' </summary>
        ''' <returns></returns>
        Public Function [Get]() As CacheItem
            Dim e As String = Nothing
            Dim cacheItem = New CacheItem With {
                .ProcName = "usp_GetQuestionInfoStatus",
                .RootName = "QuestionInfoStatus",
                .RootDisplayName = "QuestionInfoStatus"
            }
            Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now
            Try
                'remove any expired
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each entry present at the start is examined once; kept entries go back to
                    ' the queue's tail, and those no longer in the future are discarded.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(taken)
                Next
                'select most recent non expired
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ' The loop serves only to take the first element of the descending
                    ' ExpiryDateTime order; with no entries, the new item built above remains.
                    cacheItem = item
                    Exit For
                Next
                'if there is not one cached, then go and get it
                If cacheItem.MasterData Is Nothing Then
                    ' Reached only when no entry was cached, because every stored entry has a
                    ' filled table; the current tick count becomes its ID.
                    cacheItem.CacheItemID = System.DateTime.Now.Ticks
                    ' The three settings share one DBProcData key, so changing the procedure's
                    ' configuration affects timeout, expiry and row cap together.
                    cacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuestionInfoStatus)
                    cacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuestionInfoStatus)
                    cacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuestionInfoStatus)
                    Dim conn As New Framework.Connection
                    Dim SQLCMD As SqlCommand
                    Dim SQLDA As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim StartTime As Long = Date.Now.Ticks
                    ' Parameters stores one list, while the command below gets another list built
                    ' by a second read of SQLParameters.
                    cacheItem.Parameters = cacheItem.SQLParameters
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A False result from OpenConn becomes an exception carrying
                        ' ConnectionError, caught and finalised like any other failure.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            SQLCMD = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }
                            SQLCMD.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                            SQLDA.SelectCommand = SQLCMD
                            DT.BeginLoadData()
                            SQLDA.Fill(DT)
                            DT.EndLoadData()
                            Dim RowCount = DT.Rows.Count
                            ' Example: with MaxRows 1000 and 1000 rows, nothing is cut; with 1001
                            ' rows, IsMaxRows is set and row 1001 is dropped.
                            If RowCount > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                DT = DT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                            End If
                            cacheItem.MasterData = DT
                            'add to cache and return new cache item
                            CacheItemList.Add(cacheItem)
                            ' The item is already in CacheItemList when Finalise is called.
                            cacheItem.Finalise(e, StartTime, Nothing, Nothing, Nothing, False)
                        Else
                            Throw New Exception(conn.ConnectionError)
                        End If
                    Catch ex As SqlException
                        ' SqlException fills the fifth Finalise argument and other exceptions the
                        ' fourth, matching the named ex and other used for QualityDesc.
                        cacheItem.Finalise(e, StartTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(e, StartTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Cleanup happens whether the fill succeeded or threw.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        SQLDA.Dispose()
                    End Try
                    ' A failed fetch returns early, so the max-rows handler is skipped.
                    If cacheItem.Success = False Then Return cacheItem
                End If
                If cacheItem.IsMaxRows = True Then
                    ' Called for a cached entry as well as a fresh one whenever the stored result
                    ' was truncated.
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If
                Return cacheItem
            Finally
                ' Hides the hourglass on every path out of Get, even when it was never shown.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
