' Returns the rows of usp_GetTaxAlimony_ReceivedSimpleList for an optional TaxReturnID, caching
' them per instance and then applying row-level security for a WebUID. When row security is on, a
' call without a WebUID is finalised and returned at once. A given WebUID is resolved to a
' composite user name that is passed to Finalise as the session. Cache entries are matched on
' TaxReturnID alone, so every user shares one unfiltered cached table. ApplyLinq then builds a new
' CacheItem with a filtered or copied table, so callers never get the cached table itself.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxAlimony_ReceivedSimpleList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAlimony_ReceivedSimpleList"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem
        Dim item As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxAlimony_ReceivedSimpleList",
            .RootName = "TaxAlimony_ReceivedSimpleList",
            .RootDisplayName = "TaxAlimony_ReceivedSimpleList"
        }
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Now

        Try

            ' Row-level security filters rows after getting same from cache or database.

            ' For Row-Level security we require the user principal name.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Only the sixth Finalise argument is set; the call ends before any cache or
                ' database work.
                item.Finalise(Nothing, Nothing, , , , True)
                Return item
            End If
            If WebUID.HasValue Then
                ' Reads the user's security record; a failed lookup passes its extended error
                ' message on and stops here.
                Dim cacheResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheResult.Success Then
                    item.Finalise(sessionID, Nothing, cacheResult.ExtendedErrorMessage)
                    Return item
                End If
                ' Takes the composite user name from the first row as the session, which every
                ' Finalise below receives.
                sessionID = cacheResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Each entry is taken once and only unexpired ones are re-added, clearing stale
            ' results before the search.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            ' Find in cache...
            For Each _item As CacheItem In From cached In CacheItemList Order By cached.ExpiryDateTime Descending
                ' The two branches match identically, so truncated entries are reused like
                ' complete ones.
                If _item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(_item.TaxReturnID, TaxReturnID) Then
                        item = _item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(_item.TaxReturnID, TaxReturnID) Then
                        item = _item
                        Exit For
                    End If
                End If
            Next

            ' Populate from database.
            If item.MasterData Is Nothing Then
                ' Tick-based id, the value CacheExists searches for.
                item.CacheItemID = DateTime.Now.Ticks
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedSimpleList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedSimpleList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedSimpleList)
                Dim dBConn As New Connection
                Dim dBComm As SqlCommand
                Dim dBAdapter As New SqlDataAdapter
                Dim dBTable As New DataTable
                Dim stopwatch As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Open DB connection.
                    If Not dBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dBConn.ConnectionError)
                    End If
                    dBComm = New SqlCommand With {
                        .Connection = dBConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }
                    dBComm.Parameters.AddRange(item.SQLParameters.ToArray)
                    dBAdapter.SelectCommand = dBComm
                    dBTable.BeginLoadData()
                    dBAdapter.Fill(dBTable)
                    dBTable.EndLoadData()

                    ' For example, MaxRows 200 and 350 rows keep the first 200 and set IsMaxRows.
                    If dBTable.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dBTable = dBTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If

                    ' Cache result.
                    item.MasterData = dBTable
                    ' The cached table stays unfiltered; security is applied only to the copy
                    ' built by ApplyLinq.
                    CacheItemList.Add(item)

                    item.Finalise(sessionID, stopwatch)

                Catch ex As SqlException

                    ' SQL errors and other errors are passed in different Finalise positions.
                    item.Finalise(sessionID, stopwatch, Nothing, Nothing, ex)

                Catch ex As Exception

                    item.Finalise(sessionID, stopwatch, Nothing, ex)

                Finally

                    ' Releases the connection and adapter whether or not Fill succeeded.
                    If dBConn IsNot Nothing Then dBConn.CloseConn()
                    dBConn.Dispose()
                    dBAdapter.Dispose()

                End Try

                ' Failed results are not cached and skip the row filter.
                If Not item.Success Then
                    Return item
                End If

            End If

            If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            ' The caller receives a new item, so the cached entry and its table are left
            ' unchanged.
            Return item.ApplyLinq(WebUID)

        Finally

            ' Also runs after the early returns above.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID? As Integer)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Copies the identifying and expiry fields to a new item and gives it its own MasterData,
    ''' filtered by the client ids the WebUID may see.
    ''' </summary>
    Public Function ApplyLinq(WebUID? As Integer) As CacheItem
        Dim item As New CacheItem(TaxReturnID) With {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }
        ' Stays empty when there is no WebUID; in that case the table is copied whole below.
        Dim EligibleClientIDs As New List(Of Integer?)

        ' Row-level security (step 1)...
        If WebUID.HasValue Then
            ' Distinct CLIENTID values from the user's row-security records make up the allowed
            ' set.
            EligibleClientIDs = RENNONOR.DataLayer.RowSecurity.
                        Get(Nothing, WebUID, False, True).
                        Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)
        End If

        ' Row-level security (step 2)...
        If WebUID.HasValue Then
            Dim selection As IEnumerable(Of DataRow)
            Try
                ' Keeps a row when its CLIENTID is null or in the allowed set; with allowed {7,
                ' 9}, rows with 7, 8 and null keep 7 and null.
                selection = (From row In MasterData.AsEnumerable
                             Where Not WebUID.HasValue OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse EligibleClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                             Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxAlimony_ReceivedSimpleList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches produce a Clone instead,
            ' which keeps the columns without rows.
            If selection Is Nothing OrElse selection.Count = 0 Then
                ' Return empty table...
                item.MasterData = MasterData.Clone
            Else
                ' Return selected rows as data table...
                item.MasterData = selection.CopyToDataTable
            End If
        Else
            ' Copy duplicates columns and rows, so edits to the returned table do not reach the
            ' cache.
            item.MasterData = MasterData.Copy
        End If

        Return item
    End Function

End Class

''' <summary>
''' Result column names; CLIENTID is the column the row filter reads.
''' </summary>
Public Module Fields

    Public ALIMONYFULLNAME As String = "ALIMONYFULLNAME"
    Public CLIENTID As String = "CLIENTID"
    Public TAXALIMONYID As String = "TAXALIMONYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module

End Namespace
