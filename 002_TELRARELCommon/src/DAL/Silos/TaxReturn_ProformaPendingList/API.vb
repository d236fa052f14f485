Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Namespace DAL.Silos.TaxReturn_ProformaPendingList
''' <summary>
''' Reads the pending proforma list and keeps results in CacheItemList. A cached item is reused when
''' its parameters cover the request.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
#Region "Properties"
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_ProformaPendingList"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one item has this id. A duplicate id reads as not cached.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Methods"

    Public Function [Get](Optional ByVal TaxYear As Integer? = Nothing, Optional ByVal ClientStatusID As Integer? = Nothing, Optional ByVal TaxContactUID As Integer? = Nothing, Optional ByVal DBSearchText As String = Nothing, Optional ByVal OfficeID As Integer? = Nothing) As CacheItem
        Dim Output As CacheItem
        Dim Source As New CacheItem(TaxYear, ClientStatusID, TaxContactUID, DBSearchText, OfficeID) With {.ProcName = "usp_GetTaxReturn_ProformaPendingList", .RootName = "TaxReturn_ProformaPendingList", .RootDisplayName = "TDO"}
        Dim ErrorText As String = Nothing
        ' Updated on every call, whether it is a cache hit or not.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' See if there is a cache item that matches what we need
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Items are ordered by expiry, latest first, so among several matches the one that
            ' expires last is used.
            For Each CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' Default to MaxRows
                If CacheItem.IsMaxRows Then
                    ' If we are only retrieving default rows, then we will use this item even if it has expired
                    If GeneralHelpers.ExactMatch(CacheItem.TaxYear, TaxYear) AndAlso GeneralHelpers.ExactMatch(CacheItem.ClientStatusID, ClientStatusID) AndAlso GeneralHelpers.ExactMatch(CacheItem.TaxContactUID, TaxContactUID) AndAlso GeneralHelpers.ExactMatch(CacheItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(CacheItem.OfficeID, OfficeID) Then
                        ' A capped item holds only part of the rows, so it is reused only when all
                        ' five parameters match exactly. Filtering it for a narrower request could
                        ' miss rows.
                        Source = CacheItem
                        Exit For
                    End If
                ElseIf If(CacheItem.TaxYear Is Nothing, True, GeneralHelpers.ExactMatch(CacheItem.TaxYear, TaxYear)) AndAlso If(CacheItem.ClientStatusID Is Nothing, True, GeneralHelpers.ExactMatch(CacheItem.ClientStatusID, ClientStatusID)) AndAlso If(CacheItem.TaxContactUID Is Nothing, True, GeneralHelpers.ExactMatch(CacheItem.TaxContactUID, TaxContactUID)) AndAlso CacheItem.DBSearchText = DBSearchText AndAlso If(CacheItem.OfficeID Is Nothing, True, GeneralHelpers.ExactMatch(CacheItem.OfficeID, OfficeID)) Then
                    ' If the cache item is bigger than we want, we will only use it if it hasn't expired yet

                    Source = CacheItem
                    ' An uncapped item matches when each of its year, status, contact and office
                    ' is Nothing or equal to the request, and its search text is equal. ApplyLinq
                    ' then narrows it. For example, an item fetched with no filters serves a
                    ' request for any TaxYear with the same search text.
                    Exit For
                End If

            Next

            ' No match was found in the data cache, so we need to call the database
            If Source.MasterData Is Nothing Then
                ' Current ticks become the item id that CacheExists looks up.
                Source.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap are all read under the same key.
                Source.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_ProformaPendingList)
                Source.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_ProformaPendingList)
                Source.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_ProformaPendingList)

                Dim Conn As New Framework.Connection
                Dim Cmd As SqlClient.SqlCommand
                Dim DataAdapter As New SqlClient.SqlDataAdapter
                Dim DataTable As New DataTable
                Dim StartCacheItemID As Long = Date.Now.Ticks

                Source.Parameters = Source.SQLParameters

                Try
                    ' Shown only when the database is queried. The outer Finally hides it on every
                    ' path, including cache hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' Open the database Connection
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Cmd = New SqlClient.SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Source.QueryTimeout, .CommandText = Source.ProcName}
                        Cmd.Parameters.AddRange(Source.SQLParameters.ToArray)

                        ' Connect the command to the adapter
                        DataAdapter.SelectCommand = Cmd

                        ' Retrieve the data into a Datatable
                        DataTable.BeginLoadData()
                        DataAdapter.Fill(DataTable)
                        DataTable.EndLoadData()

                        ' Try and prevent large tables from causing a problem on the server
                        If DataTable.Rows.Count > Source.MaxRows Then
                            Source.IsMaxRows = True
                            DataTable = DataTable.AsEnumerable.Take(Source.MaxRows).CopyToDataTable
                        End If

                        ' Add the new data to the cache
                        Source.MasterData = DataTable
                        ' The full or capped table is cached before ApplyLinq, so later requests
                        ' with narrower filters can be served from it.
                        CacheItemList.Add(Source)

                        ' We apply the LinQ params when we return the data from the cache so that we return the largest relevant dataset
                        Source.Finalise(ErrorText, StartCacheItemID, Nothing, Nothing, Nothing, False)
                    Else
                        ' Could not connect to the database
                        Throw New Exception(Conn.ConnectionError)
                    End If
                Catch Ex As SqlClient.SqlException
                    Source.Finalise(ErrorText, StartCacheItemID, Nothing, Nothing, Ex, False)
                Catch Ex As Exception
                    Source.Finalise(ErrorText, StartCacheItemID, Nothing, Ex, Nothing, False)
                Finally
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                    DataAdapter.Dispose()
                End Try

                ' On failure the unfiltered Source is returned, skipping the max-rows handler and
                ' ApplyLinq.
                If (Not Source.Success) Then
                    Output = Source
                    Return Output
                End If
            End If

            ' Now work out what to return, based on what was asked for
            If Source.IsMaxRows Then
                ' This runs for capped items whether they came from the cache or from a fresh
                ' query.
                RENNONOR.HandleDALIsMaxRows?.Invoke(Source)
            End If
            Output = Source.ApplyLinq(TaxYear, ClientStatusID, TaxContactUID, OfficeID)

        Finally
            ' hide hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return Output

    End Function

#End Region

End Class
End Namespace
