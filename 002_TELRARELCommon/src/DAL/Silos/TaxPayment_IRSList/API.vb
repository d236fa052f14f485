' Serves the usp_GetTaxPayment_IRSList result for a TaxReturnID through an in-memory cache. Get
' first drops expired entries, then reuses the matching entry with the latest expiry. Only when no
' entry matches does it open a connection, run the procedure with limits read from DataLayer, trim
' the rows to MaxRows and add the new entry to CacheItemList. Load failures are recorded on the
' returned item through Finalise rather than thrown, and the hourglass and max-rows callbacks are
' raised around the load.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPayment_IRSList
Public Class API

#Region "Private Variables"

    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

    ''' <summary>
    ''' The backing field _CacheItemList, used directly in Get, is this same collection.
    ''' BlockingCollection lets concurrent callers take and add entries.
    ''' </summary>
    Friend Property CacheItemList() As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "TaxPayment_IRSList"

#End Region

#Region "Properties - Custom"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID; if two entries share the ID, the result
    ''' is False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In _CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructor"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    Public Function [Get](
        Optional TaxReturnID As Integer? = Nothing
        ) As CacheItem

        ' Starts as an unloaded item with no MasterData; a cache hit replaces it, or the load
        ' below fills it.
        Dim l_CacheItem As New CacheItem(
            TaxReturnID:=TaxReturnID
            ) With {
            .ProcName = "usp_GetTaxPayment_IRSList",
            .RootName = "TaxPayment_IRSList",
            .RootDisplayName = "TaxPayment_IRSList"
        }

        Dim ErrorInSproc As String = Nothing


        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Removes expired entries: each entry is taken out once and put back only if its
            ' ExpiryDateTime is still in the future. If another caller takes an entry first,
            ' TryTake fails and the loop moves on.
            For n = 1 To _CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If _CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then _CacheItemList.Add(taken)
            Next

            '  See if an entry already exists in the cache.
            ' Get all the items in ExpiryDateTime desc order
            For Each item In _CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Entries with the latest expiry are tried first. Both branches match on
                ' TaxReturnID alone, so a capped entry is reused just like an uncapped one. The
                ' cached instance itself is returned, not a copy.
                If item.IsMaxRows Then
                    '  item.MaxRows <= MaxRows
                    ' it has cached maxRows or less records
                    '   so it can only be used if we want that number or less
                    ' So only compare the TaxReturnID
                    '   not the MaxRows
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        l_CacheItem = item
                        Exit For
                    End If
                Else
                    ' item.IsMaxRows = false
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        l_CacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' Entries enter the cache only after MasterData is set, so only the new, unmatched
            ' item reaches the database load.
            If l_CacheItem.MasterData Is Nothing Then

                ' The tick count of the load time becomes this entry's CacheItemID, the value that
                ' CacheExists looks up.
                l_CacheItem.CacheItemID = Date.Now.Ticks

                l_CacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_IRSList)

                '  Stamp with values from RENNONOR layer
                l_CacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_IRSList)
                l_CacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_IRSList)

                Dim l_Connection As New Connection
                Dim l_SqlClientCommand As SqlCommand
                Dim l_SqlDataAdapter As New SqlDataAdapter
                Dim l_DataTable As New DataTable
                Dim l_SQLQueryTimer_StartTime As Long = Date.Now.Ticks

                l_CacheItem.Parameters = l_CacheItem.SQLParameters

                Try
                    ' Shown only on this load path, while the outer Finally hides it on every
                    ' call, including cache hits.
                    ShowDALHourGlass?.Invoke()
                    If l_Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        l_SqlClientCommand = New SqlCommand() With {
                            .Connection = l_Connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = l_CacheItem.QueryTimeout,
                            .CommandText = l_CacheItem.ProcName
                        }

                        '  Parameters
                        l_SqlClientCommand.Parameters.AddRange(l_CacheItem.SQLParameters.ToArray)

                        l_SqlDataAdapter.SelectCommand = l_SqlClientCommand

                        l_DataTable.BeginLoadData()
                        l_SqlDataAdapter.Fill(l_DataTable)

                        l_DataTable.EndLoadData()

                        Dim rowCount As Integer = l_DataTable.Rows.Count

                        '  By fetching one more record than the max we can tell if we reached the range.  We dont need a record to process.
                        '  at the Presenter or Controller oe view level we can determine if the max was reached

                        If rowCount > l_CacheItem.MaxRows Then
                            ' Example: with MaxRows 500 and 501 rows returned, IsMaxRows becomes
                            ' True and only the first 500 rows are kept. With exactly 500 rows,
                            ' nothing changes.
                            l_CacheItem.IsMaxRows = True
                            l_DataTable = l_DataTable.AsEnumerable.Take(l_CacheItem.MaxRows).CopyToDataTable
                        End If

                        l_CacheItem.MasterData = l_DataTable
                        ' The entry enters the cache before Finalise runs. A failure in OpenConn
                        ' or Fill skips this line, so failed loads are never cached.
                        CacheItemList.Add(l_CacheItem)
                        l_CacheItem.Finalise(
                             ErrorInSproc, l_SQLQueryTimer_StartTime, Nothing, Nothing, Nothing, False
                         )

                    Else
                        ' Turns a failed open into an exception, so it is recorded through the
                        ' same Finalise path as the other errors.
                        Throw New Exception(l_Connection.ConnectionError)
                    End If

                Catch sqlex As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, and neither
                    ' is rethrown to the caller.
                    l_CacheItem.Finalise(ErrorInSproc, l_SQLQueryTimer_StartTime, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    l_CacheItem.Finalise(ErrorInSproc, l_SQLQueryTimer_StartTime, Nothing, ex, Nothing, False)
                Finally
                    If l_Connection IsNot Nothing Then
                        l_Connection.CloseConn()
                    End If
                    l_Connection.Dispose()
                    l_SqlDataAdapter.Dispose()
                End Try

                ' Failed items return here, skipping the max-rows callback.
                If l_CacheItem.Success = False Then
                    Return l_CacheItem
                End If

            End If

            If l_CacheItem.IsMaxRows Then
                ' Raised for cached and newly loaded entries alike whenever the data was capped.
                HandleDALIsMaxRows?.Invoke(l_CacheItem)
            End If

            Return l_CacheItem

        Finally
            HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
