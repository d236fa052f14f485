' Returns the TaxFBAR_SimpleList rows for a tax return, either from an in-memory cache of
' CacheItem entries or by running the stored procedure and caching what it returns. Get follows a
' fixed order. It first applies the row-security gate and looks up the web user's composite name.
' It then purges expired entries and searches the rest by TaxReturnID. On a miss it queries the
' database. Every successful path ends in CacheItem.ApplyLinq, which returns a per-user filtered
' copy. The cache list is shared by every call on the same API instance.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields

Namespace DAL.Silos.TaxFBAR_SimpleList

Public Class API

    ''' <summary>
    ''' Used only on a cache miss, to open a fresh connection for the stored procedure.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Thread-safe list of loaded result sets; an entry is added only after its query fills without
    ''' error.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxFBAR_SimpleList"

    ''' <summary>
    ''' True only when exactly one entry carries the id, so zero or duplicate ids both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim ci As New CacheItem(TaxReturnID)
        ci.ProcName = "usp_GetTaxFBAR_SimpleList"
        ci.RootName = "TaxFBAR_SimpleList"
        ci.RootDisplayName = "TaxFBAR_SimpleList"

        Dim compositeUser As String = Nothing
        LastActivityDateTime = Date.Now

        Try

            ' With row security on, a call without WebUID returns at once: no query runs, and
            ' Finalise gets True as its last argument.
            If IsRowSecurity Then
                If WebUID Is Nothing Then
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ci
                End If
            End If

            If WebUID IsNot Nothing Then
                ' If the user lookup fails, its error message is passed on and no cache or
                ' database work happens.
                Dim dtUser As TELRAREL.Common.DAL.Framework.CacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)
                If dtUser.Success = False Then
                    ci.Finalise(compositeUser, Nothing, dtUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                End If
                ' Takes the name from the first row of the lookup result; it is passed to every
                ' Finalise call below.
                compositeUser = dtUser.Data.Rows(0).Field(Of String)(COMPOSITEUSERNAME)
            End If

            ' The loop bound is fixed at the starting Count, so each item is taken once and
            ' re-added only if its ExpiryDateTime is still in the future; expired entries simply
            ' drop out.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Searches newest expiry first, so the latest matching load wins; in both branches
            ' only an ExactMatch on TaxReturnID selects an entry.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                        ci = item
                        Exit For
                    Else
                        Continue For
                    End If

                Else
                    If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                        ci = item
                        Exit For
                    End If

                End If

            Next

            ' MasterData is still Nothing only when no cached entry matched, so ci is still the
            ' fresh item built at the top.
            If ci.MasterData Is Nothing Then

                ci.CacheItemID = DateTime.Now.Ticks
                ci.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxFBAR_SimpleList)
                ci.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxFBAR_SimpleList)
                ci.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxFBAR_SimpleList)

                Dim context As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable

                ' Start ticks go to Finalise so the query duration can be measured.
                Dim queryExecStart As Long = DateTime.Now.Ticks
                ci.Parameters = ci.SQLParameters

                Try

                    ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as a general Exception carrying ConnectionError, and
                    ' the second Catch handles it.
                    If Not context.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(context.ConnectionError)
                    End If
                    cmd = New SqlCommand()
                    cmd.Connection = context.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = ci.QueryTimeout
                    cmd.CommandText = ci.ProcName
                    ' SQLParameters builds a new list on each read, so the command does not share
                    ' its list with ci.Parameters.
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount = dt.Rows.Count
                    ' With MaxRows 500 and 620 returned rows, the first 500 are kept and IsMaxRows
                    ' is set, which changes how later lookups may reuse this entry.
                    If rowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(ci.MaxRows).CopyToDataTable
                    End If
                    ci.MasterData = dt
                    ' The entry is cached only after the fill succeeds; any exception skips this
                    ' line, so failed loads are never stored.
                    CacheItemList.Add(ci)
                    ci.Finalise(compositeUser, queryExecStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in Finalise's fifth argument and all other errors in its
                    ' fourth, keeping the two kinds apart.
                    ci.Finalise(compositeUser, queryExecStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(compositeUser, queryExecStart, Nothing, ex, Nothing, False)

                Finally
                    If Not context Is Nothing Then
                        context.CloseConn()
                    End If
                    context.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load goes back as is, without filtering or the max-rows callback.
                If Not ci.Success Then
                    Return ci
                End If

            End If

            If ci.IsMaxRows Then
                ' The callback receives the shared cached item, not the filtered copy that is
                ' returned.
                HandleDALIsMaxRows?.Invoke(ci)
            End If

            ' Callers always get a new CacheItem from ApplyLinq, never the cached instance.
            Return ci.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including the early returns where ShowDALHourGlass was never
            ' invoked.
            HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
