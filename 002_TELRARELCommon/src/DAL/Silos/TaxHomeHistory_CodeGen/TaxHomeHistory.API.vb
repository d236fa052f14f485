' Serves TaxHomeHistory_CodeGen data per TaxReturnID from an in-memory cache and falls back to the
' usp_GetTaxHomeHistory_CodeGen stored procedure on a miss. Get first purges expired items and
' then looks for a cached item with a matching TaxReturnID. Only when none is found does it open a
' connection with the constructor's credentials, fill a DataTable, cut it to the configured row
' limit and add it to CacheItemList. A successful call ends in ApplyLinq with the spouse and
' taxpayer flags, while a failed load returns the item itself without ApplyLinq.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxHomeHistory_CodeGen

    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get on this instance. BlockingCollection lets concurrent callers take
        ''' and add items without a separate lock.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxHomeHistory_CodeGen"

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID. Zero or duplicate matches
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](
                    Optional TaxReturnID As Integer? = Nothing,
                    Optional IsSpouse As Boolean = False,
                    Optional IsTaxPayer As Boolean = False) As CacheItem

            ' A fresh item has no MasterData, and the check further down relies on that to tell a
            ' cache miss from a hit.
            Dim d As New CacheItem(TaxReturnID)

            With d
                .ProcName = "usp_GetTaxHomeHistory_CodeGen"
                .RootName = "TaxHomeHistory_CodeGen"
                .RootDisplayName = "TaxHomeHistory_CodeGen"
            End With

            Dim errorMessage As String = Nothing
            Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                'Remove expired cache items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop bound is read once, so each item present at the start is taken once
                    ' and added back only if it is unexpired. A TryTake that finds the list empty
                    ' just skips.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'First check if required data has already been cached. If so, use it.
                'cache items are unique only when maxRows are different IDs are same
                'cache item with more maxRows will do for smaller maxRows required
                'hence take that which has max returned rows
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Items are visited newest expiry first, and the first one whose TaxReturnID
                    ' passes ExactMatch is used. Both branches accept an item on that same test.
                    If item.IsMaxRows Then
                        If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                            d = item
                            Exit For
                        End If
                    Else
                        If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                            d = item
                            Exit For
                        End If
                    End If
                Next

                'No cache data exists so get the data from the db
                If d.MasterData Is Nothing Then
                    ' The current time's Ticks become this item's ID and, below, the log entry ID.
                    ' Timeout, expiry and row limit come from settings for this procedure.
                    d.CacheItemID = Date.Now.Ticks
                    d.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_CodeGen)
                    d.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_CodeGen)
                    d.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_CodeGen)
                    Dim Conn As New DAL.Framework.Connection
                    Dim Comm As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim logEntryID As Long = Date.Now.Ticks
                    d.Parameters = d.SQLParameters
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        Comm = New SqlCommand() With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = d.QueryTimeout,
                            .CommandText = d.ProcName
                        }

                        Comm.Parameters.AddRange(d.SQLParameters.ToArray)

                        da.SelectCommand = Comm
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'MaxRows specified and rows returned exceed MaxRows
                        Dim rows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and IsMaxRows is set. If MaxRows is Nothing, the comparison yields
                        ' Nothing and nothing is cut.
                        If rows > d.MaxRows Then
                            d.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(d.MaxRows.Value).CopyToDataTable
                        End If
                        d.MasterData = dt

                        'Cache the data
                        CacheItemList.Add(d)

                        'flag cache as filled
                        d.Finalise(errorMessage, logEntryID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other exceptions reach Finalise in different argument
                        ' positions. The outcome is read back through d.Success below.
                        d.Finalise(errorMessage, logEntryID, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        d.Finalise(errorMessage, logEntryID, Nothing, ex, Nothing, False)

                    Finally
                        ' Closes and disposes the connection and adapter whether the load
                        ' succeeded or threw.
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns the item as Finalise left it, skipping the max-rows
                    ' handler and ApplyLinq.
                    If Not d.Success Then
                        Return d
                    End If
                End If

                ' The max-rows handler runs for truncated items whether they came from the cache
                ' or from the database.
                If d.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(d)
                Return d.ApplyLinq(IsSpouse, IsTaxPayer)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Declares no members. The DataLayer.TaxHomeHistory_CodeGen cache list is emptied by
    ''' TaxHomeHistory.CacheExpiry.
    ''' </summary>
    Public Class CacheExpiry

    End Class
End Namespace
