' Caches the results of usp_GetTaxYear_AddTaxReturnList per ClientID, IsActive and TaxYear. Get
' follows the same sequence as the TaxUnemploymentBenefit_SimpleList API: row-security gate,
' user-name lookup, pruning of expired entries, cache lookup, and a database fetch capped at the
' configured row limit. The cache lookup lets a broader, untruncated entry serve a narrower
' request. The requested IsActive and TaxYear values are then passed to ApplyLinq together with
' WebUID.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxYear_AddTaxReturnList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxYear_AddTaxReturnList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsActive is a non-nullable Boolean that defaults to False, so leaving it out and passing
    ''' False give the same cache key.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional TaxYear As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim cachedItem As New CacheItem(ClientID, IsActive, TaxYear)
        cachedItem.ProcName = "usp_GetTaxYear_AddTaxReturnList"
        cachedItem.RootName = "TaxYear_AddTaxReturnList"
        cachedItem.RootDisplayName = "TaxYear_AddTaxReturnList"
        Dim userName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' A call without a WebUID under row security is finalised and returned before the
            ' cache or the database is touched.
            If RENNONOR.IsRowSecurity Then
                If WebUID Is Nothing Then
                    cachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cachedItem
                End If
            End If

            If WebUID IsNot Nothing Then
                Dim userNameCacheItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                If Not userNameCacheItem.Success Then
                    cachedItem.Finalise(userName, Nothing, userNameCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cachedItem
                Else
                    userName = userNameCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Each entry present at the start is taken once and re-queued only while its
            ' ExpiryDateTime is still in the future.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            For Each existingItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' A truncated entry is reused only when all three keys match exactly, because its
                ' table may be missing rows that a different request would need.
                If existingItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(existingItem.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(existingItem.TaxYear, TaxYear) Then
                        cachedItem = existingItem
                        Exit For
                    End If
                Else
                    ' An untruncated entry also serves narrower requests: one cached with IsActive
                    ' False matches any IsActive, and one with no TaxYear matches any TaxYear. For
                    ' example, an entry for client 7 with False and no year serves a request for
                    ' client 7, True, year Y. An entry for client 7, True, year Y does not serve a
                    ' request for client 7 with False.
                    If GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) Then
                        If (Not existingItem.IsActive) OrElse existingItem.IsActive = IsActive Then
                            If existingItem.TaxYear Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.TaxYear, TaxYear) Then
                                cachedItem = existingItem
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            ' Only a miss reaches the database. The new entry is keyed by the values requested, so
            ' a later, narrower request can hit it.
            If cachedItem.MasterData Is Nothing Then
                cachedItem.CacheItemID = Date.Now.Ticks
                cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxYear_AddTaxReturnList)
                cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxYear_AddTaxReturnList)
                ' Timeout, expiry and row limit are all looked up for this one procedure.
                cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxYear_AddTaxReturnList)

                Dim DAL As New TELRAREL.Common.DAL.Framework.Connection
                Dim SQLCommand As SqlClient.SqlCommand
                Dim dataAdaptor As New SqlClient.SqlDataAdapter

                Dim resultDataTable As New DataTable
                Dim resultCount As Integer
                Dim executionBeginTicks As Long = Date.Now.Ticks
                ' Parameters and the command each get their own new set of SqlParameter objects.
                cachedItem.Parameters = cachedItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not DAL.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DAL.ConnectionError)
                    End If

                    SQLCommand = New SqlClient.SqlCommand() With {
                        .Connection = DAL.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cachedItem.QueryTimeout,
                        .CommandText = cachedItem.ProcName
                    }
                    SQLCommand.Parameters.AddRange(cachedItem.SQLParameters.ToArray)

                    dataAdaptor.SelectCommand = SQLCommand

                    resultDataTable.BeginLoadData()
                    dataAdaptor.Fill(resultDataTable)
                    resultDataTable.EndLoadData()

                    resultCount = resultDataTable.Rows.Count

                    ' With MaxRows 100 and 101 rows returned, the first 100 rows are kept and
                    ' IsMaxRows marks the table as truncated for later lookups and for the
                    ' handler.
                    If resultCount > cachedItem.MaxRows Then
                        cachedItem.IsMaxRows = True
                        resultDataTable = resultDataTable.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable()
                    End If

                    cachedItem.MasterData = resultDataTable
                    ' Only a completed fill is cached; any exception above skips this line.
                    CacheItemList.Add(cachedItem)

                    cachedItem.Finalise(userName, executionBeginTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    cachedItem.Finalise(userName, executionBeginTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cachedItem.Finalise(userName, executionBeginTicks, Nothing, ex, Nothing, False)
                Finally
                    If DAL IsNot Nothing Then
                        DAL.CloseConn()
                    End If
                    DAL.Dispose()
                    dataAdaptor.Dispose()
                End Try

                ' A failure returns the raw item before any max-rows handling or ApplyLinq.
                If Not cachedItem.Success Then Return cachedItem

            End If

            ' Runs for cache hits and fresh fetches alike whenever the table was truncated.
            If cachedItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
            End If

            ' The requested IsActive and TaxYear are passed here, not the cached entry's values,
            ' because a broader entry may have been matched.
            Return cachedItem.ApplyLinq(IsActive, TaxYear, WebUID)

        Finally
            ' Hides the hourglass on every exit path, including the early returns.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class


Public Class CacheExpiry

End Class

End Namespace
