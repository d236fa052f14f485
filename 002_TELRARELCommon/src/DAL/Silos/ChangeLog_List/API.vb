' Serves ChangeLog_List rows from the usp_GetChangeLog_List stored procedure through an in-memory
' cache held by each API instance. Get first drops expired entries. It then looks for a cached
' entry whose filters cover the request. Only when none is found does it open a connection with
' the stored credentials, fill a DataTable, cap it at the configured row limit and add the result
' to the cache. Either way the caller receives a copy made by CacheItem.ApplyLinq and filtered in
' memory on the user, change-log type and proc-root IDs, so cached entries keep their full data.
Option Explicit On
Option Infer Off

Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.ChangeLog_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cache shared by every Get call on this instance; with the default constructor the
        ''' BlockingCollection is backed by a ConcurrentQueue, so TryTake removes from the front and
        ''' Add appends at the back.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ChangeLog_List"

        ''' <summary>
        ''' True only when exactly one cached entry carries this CacheItemID; no match or several
        ''' matches both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(ByVal cached As CacheItem)
                                               Return cached.CacheItemID = id
                                           End Function).Count = 1
            End Get
        End Property

        Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional ChangeLogTypeID As Integer? = Nothing, Optional ProcRootID As Integer? = Nothing, Optional TaxReturnID As Integer? = Nothing) As CacheItem
            Dim item As New CacheItem(DateFrom, DateTo, AddedByUID, ChangeLogTypeID, ProcRootID, TaxReturnID)
            item.ProcName = "usp_GetChangeLog_List"
            item.RootName = "ChangeLog_List"
            item.RootDisplayName = "ChangeLog_List"
            Dim Temppath As String = Nothing
            ' Records the time of this call on RENNONOR before any cache work is done.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' Rotates the queue once: each entry present at the start is taken and put back at
                ' the end only if its ExpiryDateTime is still in the future, so expired entries
                ' drop out.
                For n As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Entries expiring latest are tried first, so the newest matching entry wins.
                For Each i As CacheItem In CacheItemList.OrderByDescending(Function(ByVal cached As CacheItem)
                                                                               Return cached.ExpiryDateTime
                                                                           End Function)
                    ' A truncated entry may lack rows that a different filter would need, so all
                    ' six arguments must match it exactly.
                    If i.IsMaxRows Then
                        If ExactMatch(i.DateFrom, DateFrom) AndAlso ExactMatch(i.DateTo, DateTo) AndAlso ExactMatch(i.AddedByUID, AddedByUID) AndAlso ExactMatch(i.ChangeLogTypeID, ChangeLogTypeID) AndAlso ExactMatch(i.ProcRootID, ProcRootID) AndAlso ExactMatch(i.TaxReturnID, TaxReturnID) Then
                            item = i
                            Exit For
                        End If
                    Else
                        ' A complete entry can be narrowed in memory, so an AddedByUID,
                        ' ChangeLogTypeID or ProcRootID it was fetched without places no
                        ' constraint, while the dates and TaxReturnID must still match; an entry
                        ' fetched with only DateFrom set can serve a request that also asks for
                        ' AddedByUID 7.
                        If ExactMatch(i.DateFrom, DateFrom) AndAlso ExactMatch(i.DateTo, DateTo) AndAlso If(i.AddedByUID.HasValue, ExactMatch(i.AddedByUID, AddedByUID), True) AndAlso If(i.ChangeLogTypeID.HasValue, ExactMatch(i.ChangeLogTypeID, ChangeLogTypeID), True) AndAlso If(i.ProcRootID.HasValue, ExactMatch(i.ProcRootID, ProcRootID), True) AndAlso ExactMatch(i.TaxReturnID, TaxReturnID) Then
                            item = i
                            Exit For
                        End If
                    End If
                Next
                ' No cached entry with data was chosen, so the query runs and item becomes a new
                ' cache entry.
                If item.MasterData Is Nothing Then
                    ' The tick count of the current time becomes the entry's ID, which CacheExists
                    ' looks up.
                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetChangeLog_List)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetChangeLog_List)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetChangeLog_List)
                    Dim cn As New Connection
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim dta As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dtb As New DataTable
                    Dim tix As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command below gets its
                    ' own list rather than the one stored in Parameters.
                    item.Parameters = item.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If
                        cmd = New Microsoft.Data.SqlClient.SqlCommand
                        With cmd
                            .Connection = cn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = item.QueryTimeout
                            .CommandText = item.ProcName
                            .Parameters.AddRange(item.SQLParameters.ToArray)
                            dta.SelectCommand = cmd
                        End With
                        dtb.BeginLoadData()
                        dta.Fill(dtb)
                        dtb.EndLoadData()
                        Dim rowCount As Integer = dtb.Rows.Count
                        ' With MaxRows 5000 and 5200 rows returned, only the first 5000 are kept
                        ' and IsMaxRows is set; exactly 5000 rows are kept whole and unflagged.
                        If item.MaxRows IsNot Nothing Then
                            If rowCount > item.MaxRows Then
                                item.IsMaxRows = True
                                dtb = dtb.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                            End If
                        End If
                        item.MasterData = dtb
                        ' Only a successful fill reaches this line, so failed queries are never
                        ' cached.
                        CacheItemList.Add(item)
                        item.Finalise(Temppath,
                                      tix,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      False)
                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors go to Finalise in a different argument from other exceptions.
                        item.Finalise(Temppath,
                                      tix,
                                      Nothing,
                                      Nothing,
                                      ex,
                                      False)
                    Catch ex As Exception
                        item.Finalise(Temppath,
                                      tix,
                                      Nothing,
                                      ex,
                                      Nothing,
                                      False)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        dta.Dispose()
                    End Try
                    ' On failure the raw item is returned without in-memory filtering or the
                    ' max-rows callback.
                    If Not item.Success Then Return item
                End If

                ' Raised for truncated data whether it came from the cache or the database.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                ' ApplyLinq returns a filtered copy, so the cached entry keeps its full rows for
                ' later requests.
                [Get] = item.ApplyLinq(AddedByUID, ChangeLogTypeID, ProcRootID)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
