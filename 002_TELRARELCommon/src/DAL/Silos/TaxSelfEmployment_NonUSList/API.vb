' Fetches the non-US self-employment list for an optional tax return by running
' usp_GetTaxSelfEmployment_NonUSList, and keeps each fetched table in a cache held by the API
' instance. Get first drops expired items from the shared BlockingCollection. It then reuses the
' unexpired item whose TaxReturnID matches, preferring the one that expires last. Only when
' nothing matches does it open a connection with the constructor's credentials, fill a DataTable,
' cap it at MaxRows and add the item to the cache. The hourglass delegates bracket the call, and
' the hide delegate runs on every exit from Get.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxSelfEmployment_NonUSList
    Public Class API
        ''' <summary>
        ''' Shared by every Get call on this instance. Items enter it only after a database fill in
        ''' Get, and leave it only in the expiry sweep at the start of Get.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxSelfEmployment_NonUSList"
        ''' <summary>
        ''' True only when exactly one cached item carries the given ID; no match gives False, and
        ''' so would two items stamped with the same tick count.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
            End Get
        End Property
        ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get](
            Optional TaxReturnID As Integer? = Nothing
        ) As CacheItem

            ' Starts as a fresh item carrying only the requested TaxReturnID. It is replaced below
            ' if a cached match exists, and its MasterData stays Nothing until a load fills it.
            Dim CacheItem As New CacheItem(TaxReturnID)

            'Region Constants
            CacheItem.ProcName = "usp_GetTaxSelfEmployment_NonUSList"
            CacheItem.RootName = "TaxSelfEmployment_NonUSList"
            CacheItem.RootDisplayName = "TaxSelfEmployment_NonUSList"
            'End Region

            Dim compositeUserName As String = Nothing
            LastActivityDateTime = Date.Now

            Try
                'Remove expired items from cache
                'The AppStart/Init processes may call some API's which will add
                'a CacheItem to the BlockingCollection list. We have to handle
                'the cache addition, but when it comes to the first call to
                'the API, we want only to proceed with cache load if the Item
                'is not there yet, OR it has "recently" expired.

                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop bound is read once, so each item present at the start is taken
                    ' once. Unexpired items go back to the tail of the default queue-backed
                    ' collection; expired ones are dropped. If the list is emptied meanwhile,
                    ' TryTake fails and nothing is re-added.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Try and use existing unexpired item in cache
                For Each existingItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                    ' The item expiring last wins. Truncated and complete items follow the same
                    ' rule here: either is reused only when ExactMatch accepts its TaxReturnID
                    ' against the requested one.
                    If existingItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        CacheItem = existingItem
                        Exit For
                    End If
                    If GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                        CacheItem = existingItem
                        Exit For
                    End If
                Next

                'If there is no master data currently loaded in the cache item, then we have to get it from the DB and 
                'populate the master content.
                If CacheItem.MasterData Is Nothing Then

                    'Set new Cache Item Datestamp as ID, for filtering expired items
                    CacheItem.CacheItemID = Date.Now.Ticks

                    'Set the QueryTimeout from configuration
                    CacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSList)
                    CacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSList)
                    ' MaxRows is nullable. When it has no value, RowsReturned > MaxRows is
                    ' Nothing, which If treats as False, so the table is kept whole.
                    CacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSList)
                    Dim exportConn As New DAL.Framework.Connection
                    Dim exportCmd As SqlClient.SqlCommand
                    Dim exportDA As New SqlClient.SqlDataAdapter
                    Dim exportDT As New DataTable
                    Dim dbCallStartTicks As Long = Date.Now.Ticks
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        ShowDALHourGlass?.Invoke()

                        If Not exportConn.OpenConn(
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password) Then
                            Throw New Exception(exportConn.ConnectionError)
                        End If

                        exportCmd = New SqlClient.SqlCommand With {
                      .Connection = exportConn.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = CacheItem.QueryTimeout,
                      .CommandText = CacheItem.ProcName
                  }

                        ' SQLParameters builds new objects on each read, so these are separate
                        ' from the list stored in Parameters. An SqlParameter already in one
                        ' command's collection cannot be added to another.
                        exportCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        exportDA.SelectCommand = exportCmd

                        exportDT.BeginLoadData()
                        exportDA.Fill(exportDT)
                        exportDT.EndLoadData()

                        Dim RowsReturned As Integer = exportDT.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and only the first 500 rows are kept. A MaxRows of 0 with any rows makes
                        ' CopyToDataTable throw on the empty sequence, which ends in the general
                        ' catch.
                        If RowsReturned > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            exportDT = exportDT.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        CacheItem.MasterData = exportDT

                        ' Added only after the fill succeeds, so a load that fails earlier never
                        ' enters the cache and the next call queries again.
                        CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If exportConn IsNot Nothing Then
                            exportConn.CloseConn()
                        End If
                        exportConn.Dispose()
                        exportDA.Dispose()
                    End Try

                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If
                End If

                If CacheItem.IsMaxRows Then
                    HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                Return CacheItem
            Finally
                ' Runs even on a cache hit, where the show delegate was never invoked.
                HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
