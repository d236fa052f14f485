' Serves KPIReportStatus data from an in-memory cache of CacheItem objects, loading it from the
' usp_GetKPIReportStatus stored procedure when no cached item is available. Get first drops
' expired items from the shared BlockingCollection and reuses the item with the latest expiry if
' one remains. Otherwise it queries SQL Server with the instance's credentials, trims the result
' to the configured row limit and adds the new item to the collection. Timeout, expiry and row
' limit come from RENNONOR.DataLayer, and RENNONOR callbacks show and hide a wait indicator and
' report when the row limit was hit.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.KPIReportStatus

    Public Class API

#Region " Constructors "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Variables "

        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "KPIReportStatus"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and duplicate IDs both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' does the KPIReportStatus item exist in the cache?
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Shared Methods "

#Region " Get "

        Public Function [Get]() As CacheItem

            Dim cacheItem As New CacheItem

            cacheItem.ProcName = "usp_GetKPIReportStatus"
            cacheItem.RootName = "KPIReportStatus"
            cacheItem.RootDisplayName = "KPIReportStatus"

            Dim callingFuncName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Cycles through the collection once: each item is taken out and put back only if
                ' it has not yet expired, so after Count passes only live items remain.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Takes only the first item in order of latest expiry, the freshest cached copy;
                ' with an empty collection, cacheItem stays the new, unfilled item.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    cacheItem = item
                    Exit For
                Next

                ' Reached when no usable cached item was found; the ticks value gives the new item
                ' an ID based on its load time.
                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetKPIReportStatus)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetKPIReportStatus)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetKPIReportStatus)

                    Dim ec As New Connection
                    Dim sc As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim st As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not ec.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(ec.ConnectionError)
                        End If

                        sc = New SqlCommand

                        With sc
                            .Connection = ec.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = cacheItem.QueryTimeout
                            .CommandText = cacheItem.ProcName
                            .Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                        End With

                        da.SelectCommand = sc

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept.
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = dt

                        ' An exception raised before this line leaves the cache unchanged.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(callingFuncName, st)

                    Catch ex As SqlException
                        cacheItem.Finalise(callingFuncName, st, Nothing, Nothing, ex)
                    Catch ex As Exception
                        cacheItem.Finalise(callingFuncName, st, Nothing, ex, Nothing)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released even when the query throws.
                        If ec IsNot Nothing Then ec.CloseConn()
                        ec.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load is returned straight to the caller without the max-rows
                    ' callback; success is read from the item as left by Finalise.
                    If cacheItem.Success = False Then Return cacheItem

                End If

                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                Return cacheItem

            Finally
                ' Runs on every exit, including the early failure return, so the wait indicator is
                ' always hidden.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#End Region

    End Class

End Namespace
