' Serves currency lookups from an in-memory cache and falls back to the usp_GetCurrency stored
' procedure on a miss. When a WebUID is given, Get first resolves the caller's composite username.
' It then drops expired entries from CacheItemList and looks for a cached entry whose rows cover
' the requested keys. On a miss it fills a new CacheItem from the database and adds it to the
' list. Either way the result goes through CacheItem.ApplyLinq, so callers receive a filtered
' copy, and HideDALHourGlass runs on every exit.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Currency
Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared cache of fetched results. Every Get prunes expired entries from it, and a successful
    ''' database read adds a new one.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        CacheName = "Currency"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry carries the id, so no match and duplicate ids both
    ''' give False. Ids come from DateTime.Now.Ticks at fetch time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Dim lst As Integer = (From item In CacheItemList Where item.CacheItemID = id).Count
            Return lst = 1
        End Get
    End Property

#Region "GET"
    Public Function [Get](Optional ByVal CurrencyID As Integer? = Nothing, Optional ByVal IsClientPrice As Boolean = False, Optional ByVal IsNotUSD As Boolean = False, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim ret As New CacheItem(CurrencyID, IsClientPrice, IsNotUSD)
        ret.ProcName = "usp_GetCurrency"
        ret.RootName = "Currency"
        ret.RootDisplayName = "Currency"
        Dim compositeUsername As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ' With row security on, a call without a WebUID is finalised at once with the last
            ' Finalise argument True. It returns without touching the cache or the database.
            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If


            If WebUID.HasValue Then
                ' The user's details supply the composite username passed to every later Finalise.
                ' A failed lookup returns its error message without querying currencies, and a
                ' successful one must hold at least one row because the name is read from row 0.
                Dim userDetailsResult As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userDetailsResult.Success Then
                    ret.Finalise(compositeUsername, Nothing, userDetailsResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ret
                End If
                compositeUsername = userDetailsResult.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Each entry present at the start is taken once and re-added only if its expiry is
            ' still in the future. The count is fixed beforehand because re-added items go back
            ' into the same collection.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            ' Entries that expire last are checked first, so the freshest suitable entry wins.
            For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                ' A truncated entry lacks the rows beyond MaxRows, so it is reused only when all
                ' three keys match the request. Otherwise it is skipped and never treated as a
                ' superset.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.CurrencyID, CurrencyID) AndAlso GeneralHelpers.ExactMatch(item.IsClientPrice, IsClientPrice) AndAlso GeneralHelpers.ExactMatch(item.IsNotUSD, IsNotUSD) Then
                        ret = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                ' An untruncated entry serves any request it covers, since a Nothing CurrencyID or
                ' a False flag means its rows were not narrowed by that key. For example, an entry
                ' fetched with CurrencyID Nothing and both flags False matches a request for
                ' CurrencyID 5 with IsClientPrice True, and ApplyLinq then narrows the rows.
                If (Not item.CurrencyID.HasValue OrElse GeneralHelpers.ExactMatch(item.CurrencyID, CurrencyID)) AndAlso (item.IsClientPrice = False OrElse item.IsClientPrice = IsClientPrice) AndAlso (item.IsNotUSD = False OrElse item.IsNotUSD = IsNotUSD) Then ' start of match check
                    ret = item
                    Exit For
                End If 'end of match check
            Next
            ' MasterData still Nothing means no cache entry was taken, so ret is the fresh item
            ' built above and must be filled from the database.
            If ret.MasterData Is Nothing Then
                ret.CacheItemID = DateTime.Now.Ticks
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCurrency)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCurrency)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCurrency)
                Dim connObject As New TELRAREL.Common.DAL.Framework.Connection
                Dim command As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ret.Parameters = ret.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If connObject.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(connObject.ConnectionError)
                    Else
                        command = New SqlClient.SqlCommand
                        command.Connection = connObject.Conn
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = ret.QueryTimeout
                        command.CommandText = ret.ProcName
                        command.Parameters.AddRange(ret.SQLParameters.ToArray)
                        da.SelectCommand = command
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount As Integer = dt.Rows.Count
                        ' Rows past the configured limit are dropped and the entry is flagged.
                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                        ' IsMaxRows becomes True, which limits later reuse to exact key matches.
                        If rowCount > ret.MaxRows Then
                            ret.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
                        End If
                        ret.MasterData = dt
                        ' The entry is cached only after a successful fill, before Finalise runs.
                        CacheItemList.Add(ret)
                        ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                    End If
                Catch ex As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments. Neither is
                    ' rethrown, so failure shows only through ret.Success.
                    ret.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ret.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    connObject?.CloseConn()
                    connObject.Dispose()
                    da.Dispose()
                End Try
                ' A failed fetch is returned as is, skipping the max-rows handler and ApplyLinq.
                If Not ret.Success Then Return ret
            End If
            If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            ' The cached entry is never returned directly. ApplyLinq builds a new item with the
            ' requested keys and its own table.
            Return ret.ApplyLinq(CurrencyID, IsClientPrice, IsNotUSD)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region


End Class
End Namespace
