' Serves TaxPFIC_List rows for one tax return through an in-memory cache that sits in front of the
' usp_GetTaxPFIC_List stored procedure. Each Get call first purges expired entries from
' CacheItemList and then looks for an item whose TaxReturnID matches. Only when no item with data
' is found does it run the procedure, cut the result to the configured row limit and add the new
' item to the list. The CacheExists indexer reads the same list.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPFIC_List"

        ''' <summary>
        ''' Returns True only when exactly one cached item carries this CacheItemID, so both no
        ''' match and duplicate IDs give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional TaxReturnID As System.Int32? = Nothing) As CacheItem

            Dim retval As New CacheItem(TaxReturnID)
            retval.ProcName = "usp_GetTaxPFIC_List"
            retval.RootName = "TaxPFIC_List"
            retval.RootDisplayName = "TaxPFIC_List"

            Dim webUsername As String = Nothing

            LastActivityDateTime = Date.Now

            Try

                'remove dead items in the cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Takes items Count times and puts back only those whose ExpiryDateTime is
                    ' still after now, so expired items drop out; an item expiring exactly now is
                    ' also dropped.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Items that expire latest are tried first, and the first match wins. Both
                ' branches apply the same ExactMatch test on TaxReturnID, so truncated and
                ' complete items are reused alike.
                For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)

                    If item.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                            retval = item
                            Exit For

                        End If

                    Else

                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                            retval = item
                            Exit For

                        End If

                    End If

                Next

                ' Reached on a cache miss, where retval is still the fresh item built from the
                ' argument. Also reached on a hit whose MasterData is Nothing, where that cached
                ' item itself gets a new CacheItemID and is queried again.
                If retval.MasterData Is Nothing Then

                    'retrieve from the database if the cache item wasn't found, or masterdata is nothing
                    retval.CacheItemID = Date.Now.Ticks
                    retval.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPFIC_List)
                    retval.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPFIC_List)
                    retval.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPFIC_List)

                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim sda As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim cacheCallStartTime As Long = Date.Now.Ticks

                    ' Parameters keeps its own list, and each read of SQLParameters builds a new
                    ' one, so the list given to the command below is a separate instance.
                    retval.Parameters = retval.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            ' A failed open becomes a general Exception carrying the connection
                            ' error, so it lands in the second Catch rather than the SqlException
                            ' one.
                            Throw New Exception(conn.ConnectionError)

                        End If

                        command = New SqlCommand With
                            {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = retval.QueryTimeout,
                                .CommandText = retval.ProcName
                            }

                        command.Parameters.AddRange(retval.SQLParameters.ToArray)

                        sda.SelectCommand = command

                        dt.BeginLoadData()
                        sda.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Int32 = dt.Rows.Count

                        ' build out MasterData
                        If rowCount > retval.MaxRows Then

                            retval.IsMaxRows = True

                            ' Keeps the first MaxRows rows and flags the item. With MaxRows 500
                            ' and 620 rows returned, 500 are kept and IsMaxRows becomes True;
                            ' exactly 500 rows stay whole and unflagged.
                            dt = dt.AsEnumerable.Take(retval.MaxRows).CopyToDataTable

                        End If

                        retval.MasterData = dt

                        ' The item is added before Finalise, and only after a successful fill; a
                        ' failure in the open, query or fill skips this line.
                        CacheItemList.Add(retval)

                        retval.Finalise(webUsername, cacheCallStartTime)

                    Catch ex As SqlException

                        ' Database errors and other exceptions go to different argument positions
                        ' of Finalise.
                        retval.Finalise(webUsername, cacheCallStartTime, , , ex)

                    Catch ex As Exception

                        retval.Finalise(webUsername, cacheCallStartTime, , ex)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sda.Dispose()

                    End Try

                    ' A failed fetch returns here, before the max-rows handler.
                    If Not retval.Success Then Return retval

                End If

                ' Runs for fresh and for cached truncated items alike, so the handler is invoked
                ' every time a truncated result is served.
                If retval.IsMaxRows Then

                    HandleDALIsMaxRows?.Invoke(retval)

                End If

                Return retval

            Finally

                ' Runs on every exit, including cache hits where the show callback was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

End Namespace
