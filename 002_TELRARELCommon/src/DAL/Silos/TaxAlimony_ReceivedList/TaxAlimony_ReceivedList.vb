' Returns the rows of stored procedure usp_GetTaxAlimony_ReceivedList for an optional TaxReturnID,
' keeping results in a per-instance in-memory cache. Get first drops expired cache entries, then
' looks for a remaining entry with a matching TaxReturnID, and queries the database only when none
' is found. A fresh result is cut to MaxRows, added to the cache and finalised. The cached
' CacheItem itself is returned, so every caller that hits the cache shares one MasterData table.
' Fields holds the result's column names.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxAlimony_ReceivedList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance; an entry is added only after a fill has
    ''' succeeded.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAlimony_ReceivedList"
    ''' <summary>
    ''' True only when exactly one entry carries the id, so duplicate ids give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Failures come back on the returned item through its Success state rather than as exceptions,
    ''' because the database errors are caught below.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID? As Integer = Nothing) As CacheItem
        Dim item As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxAlimony_ReceivedList",
            .RootName = "TaxAlimony_ReceivedList",
            .RootDisplayName = "TaxAlimony_ReceivedList"
        }
        Dim sessionID As String = Nothing
        RENNONOR.LastActivityDateTime = Now

        Try

            ' The loop count is read once, so each entry present at the start is taken once; only
            ' unexpired entries are put back, which purges stale results before the search.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            ' Find in cache...
            For Each _item As CacheItem In From cached In CacheItemList Order By cached.ExpiryDateTime Descending
                ' Both branches apply the same TaxReturnID test, so an entry cut at MaxRows is
                ' reused exactly like a complete one.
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
                ' Uses the tick count as the entry's id; CacheExists later looks items up by this
                ' value.
                item.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row limit are looked up per procedure, so they can differ
                ' from those of other silos.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony_ReceivedList)
                Dim dBConn As New Connection
                Dim dBComm As SqlCommand
                Dim dBAdapter As New SqlDataAdapter
                Dim dBTable As New DataTable
                ' Start time in ticks, passed to Finalise with the result.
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
                    ' BeginLoadData and EndLoadData bracket the fill so that notifications and
                    ' constraints are suspended while rows load.
                    dBTable.BeginLoadData()
                    dBAdapter.Fill(dBTable)
                    dBTable.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows, in the procedure's order, are kept.
                    If dBTable.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dBTable = dBTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If

                    ' Cache result.
                    item.MasterData = dBTable
                    ' The item goes into the cache before Finalise runs, so the same object is
                    ' both cached and returned.
                    CacheItemList.Add(item)

                    item.Finalise(sessionID, stopwatch)

                Catch ex As SqlException

                    ' SQL errors and other errors go to different argument positions of Finalise,
                    ' so each kind is recorded separately.
                    item.Finalise(sessionID, stopwatch, Nothing, Nothing, ex)

                Catch ex As Exception

                    item.Finalise(sessionID, stopwatch, Nothing, ex)

                Finally

                    ' Runs on success and failure alike, so the connection and adapter are
                    ' released even when Fill throws.
                    If dBConn IsNot Nothing Then dBConn.CloseConn()
                    dBConn.Dispose()
                    dBAdapter.Dispose()

                End Try

                ' A failed item was never added to the cache, so the next call retries the
                ' database.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Raised for cached hits as well as fresh reads, so the caller hears about truncation
            ' every time.
            If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            Return item

        Finally

            ' Runs on every exit, including cache hits that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

''' <summary>
''' Adds TaxReturnID as the only value used to match cache entries and to build the query's
''' parameters.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so each command gets its own parameter list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same entries as SQLParameters.
    ''' </summary>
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

End Class

''' <summary>
''' Column names of the procedure's result set, for reading rows by name.
''' </summary>
Public Module Fields

    Public AGREEMENTDATE As String = "AGREEMENTDATE"
    Public ALIMONYAMT As String = "ALIMONYAMT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public TAXALIMONYID As String = "TAXALIMONYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USDALIMONYAMT As String = "USDALIMONYAMT"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

End Module

End Namespace
