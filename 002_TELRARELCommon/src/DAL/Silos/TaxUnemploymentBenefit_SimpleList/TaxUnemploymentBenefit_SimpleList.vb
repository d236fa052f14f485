' Serves the result of usp_GetTaxUnemploymentBenefit_SimpleList through an in-memory cache keyed
' by TaxReturnID. API.Get runs a fixed sequence of steps: it checks row security, looks up the
' caller's user name, prunes expired entries, and then either reuses a matching CacheItem or runs
' the procedure. A fresh result is cut to the configured row limit before it is added to
' CacheItemList. Every successful call ends in CacheItem.ApplyLinq, which returns a new CacheItem
' holding a copy of the table, narrowed to the caller's permitted client IDs when a WebUID is
' given. All calls on one API instance share CacheItemList.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxUnemploymentBenefit_SimpleList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection is backed by a ConcurrentQueue by default, so TryTake removes the oldest
    ''' entry and Add appends; the pruning loop in Get depends on this to visit each entry once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxUnemploymentBenefit_SimpleList"

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID; IDs are taken from Date.Now.Ticks
    ''' when an entry is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim cachedItem As New CacheItem(TaxReturnID)
        cachedItem.ProcName = "usp_GetTaxUnemploymentBenefit_SimpleList"
        cachedItem.RootName = "TaxUnemploymentBenefit_SimpleList"
        cachedItem.RootDisplayName = "TaxUnemploymentBenefit_SimpleList"
        Dim userName As String = Nothing

        ' Set before any early return, so rejected calls still count as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security on, a call without a WebUID is finalised with only the trailing
            ' flag set and returned with no MasterData; it touches neither the cache nor the
            ' database.
            If RENNONOR.IsRowSecurity Then
                If WebUID Is Nothing Then
                    cachedItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cachedItem
                End If
            End If

            If WebUID IsNot Nothing Then
                ' A failed lookup returns its ExtendedErrorMessage on the new item. On success,
                ' the first row's COMPOSITEUSERNAME becomes the name passed to every later
                ' Finalise call.
                Dim userNameCacheItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
                If Not userNameCacheItem.Success Then
                    cachedItem.Finalise(userName, Nothing, userNameCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cachedItem
                Else
                    userName = userNameCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Count is read once, so each entry present at the start is taken once and re-added
            ' only if unexpired. For example, three entries with one expired leave two, still in
            ' their original order.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Entries are ordered by latest expiry first, so the most recently fetched match wins.
            ' Both branches compare TaxReturnID only.
            For Each existingItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                If existingItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                        cachedItem = existingItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                        cachedItem = existingItem
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only on a cache miss, because entries are added to the
            ' list only after their table is set.
            If cachedItem.MasterData Is Nothing Then
                cachedItem.CacheItemID = Date.Now.Ticks
                cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_SimpleList)
                cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_SimpleList)
                cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxUnemploymentBenefit_SimpleList)

                Dim DAL As New TELRAREL.Common.DAL.Framework.Connection
                Dim SQLCommand As SqlClient.SqlCommand
                Dim dataAdaptor As New SqlClient.SqlDataAdapter

                Dim resultDataTable As New DataTable
                Dim resultCount As Integer
                Dim executionBeginTicks As Long = Date.Now.Ticks
                ' SQLParameters builds new objects on each read. Parameters keeps one set, and the
                ' command gets a separate set at AddRange, because an SqlParameter can belong to
                ' only one SqlParameterCollection.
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

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept and cached. A MaxRows of 0 with any rows makes
                    ' CopyToDataTable throw on the empty sequence, and the general Catch records
                    ' that as a failure.
                    If resultCount > cachedItem.MaxRows Then
                        cachedItem.IsMaxRows = True
                        resultDataTable = resultDataTable.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable()
                    End If

                    cachedItem.MasterData = resultDataTable
                    ' Only a completed fetch enters CacheItemList; any exception above skips this
                    ' line.
                    CacheItemList.Add(cachedItem)

                    cachedItem.Finalise(userName, executionBeginTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ' SQL errors and other exceptions go into different Finalise arguments, so the
                    ' two kinds stay distinguishable on the item.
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

                ' Finalise sets Success. A failed fetch returns this item as it is, without going
                ' through ApplyLinq.
                If Not cachedItem.Success Then Return cachedItem

            End If

            ' This also runs when a truncated entry is reused from the cache, so the handler fires
            ' on every call that returns a truncated table.
            If cachedItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
            End If

            ' The caller gets a new item, not the cached instance, so changes to the returned
            ' table leave the cache intact.
            Return cachedItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns that happen before the hourglass is
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class


Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' This is the only cache key and the only stored-procedure argument.
    ''' </summary>
    Property TaxReturnID As Integer?

    ''' <summary>
    ''' The list is rebuilt on each read, so every caller gets new SqlParameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, but in its own list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(Me.SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)

        Me.TaxReturnID = TaxReturnID

    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

        ' Only the metadata listed below is copied; MasterData is filled further down from this
        ' entry's table.
        Dim selectedItem As New CacheItem(Me.TaxReturnID)

        With selectedItem
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
        End With

        Dim clientIDs As New List(Of Integer?)

        If WebUID IsNot Nothing Then
            ' The allowed client IDs are the distinct CLIENTID values that RowSecurity returns for
            ' this WebUID.
            clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        Dim selRows As IEnumerable(Of DataRow)
        If WebUID IsNot Nothing Then
            Try
                ' A row is kept when its CLIENTID is null or appears in the allowed list. For
                ' example, with allowed IDs 4 and 9, rows with 9 or null stay and a row with 5 is
                ' dropped.
                selRows =
                    From row In MasterData
                    Where WebUID Is Nothing OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxUnemploymentBenefit_SimpleList", ex)
            End Try
            If selRows IsNot Nothing Then
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone
                ' instead: the same columns with no rows.
                If selRows.Count > 0 Then
                    selectedItem.MasterData = selRows.CopyToDataTable
                Else
                    selectedItem.MasterData = MasterData.Clone
                End If
            Else
                selectedItem.MasterData = MasterData.Clone
            End If
        Else
            ' Without a WebUID, the whole cached table is copied, rows included.
            selectedItem.MasterData = MasterData.Copy
        End If

        Return selectedItem

    End Function

End Class
''' <summary>
''' Column names in MasterData; only CLIENTID is read by the filtering in this file.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXUNEMPLOYMENTBENEFITID As String = "TAXUNEMPLOYMENTBENEFITID"
    Public UNEMPLOYMENTBENEFITFULLNAME As String = "UNEMPLOYMENTBENEFITFULLNAME"
End Module
End Namespace
