' Fetches the advance child tax credit rows for a tax return through a stored procedure and keeps
' each result in an in-memory cache list. API.Get first drops expired entries and then reuses a
' cached entry with a matching TaxReturnID. Otherwise it opens a connection, fills a DataTable,
' caps it at the configured row limit and adds it to the list. CacheItem carries the TaxReturnID
' parameter and the result, and Fields names its columns. The RENNONOR hourglass and row-limit
' callbacks are invoked around the fetch when they are set.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Models
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAdvanceChildTaxCredit_List

    Public Class API

        ''' <summary>
        ''' Server, database and login used to open a connection on each cache miss; set once in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxAdvanceChildTaxCredit_List"

        ''' <summary>
        ''' True only when exactly one cached entry has the given ID; zero or duplicate matches give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim count = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
                Return (count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' The item made here becomes the result on a cache miss. A cache hit replaces it with the
        ''' stored entry, whose MasterData is already filled.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

            Dim cacheitem = New CacheItem(
                    TaxReturnID
            ) With {
                    .ProcName = "usp_GetTaxAdvanceChildTaxCredit_List",
                    .RootName = "TaxAdvanceChildTaxCredit_List",
                    .RootDisplayName = "TaxAdvanceChildTaxCredit_List"
                }

            Dim errMsg As String = Nothing

            ' Recorded on every call, whether it is a hit or a miss.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Goes through the list once, taking each entry and adding it back only if it has
                ' not expired. The loop bound is read once at the start, so each entry present
                ' then is checked a single time.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry comes first, so when several entries share a TaxReturnID the most
                ' recently cached one is reused.
                For Each item In CacheItemList.OrderByDescending(Function(itm) itm.ExpiryDateTime)

                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        cacheitem = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheitem = item
                            Exit For
                        End If
                    End If

                Next


                ' MasterData is still Nothing only for the new item, meaning no cached entry
                ' matched.
                If cacheitem.MasterData Is Nothing Then

                    ' The tick count of the current time becomes the entry's ID, the value
                    ' CacheExists looks up.
                    cacheitem.CacheItemID = DateTime.Now.Ticks
                    cacheitem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_List)
                    cacheitem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_List)
                    cacheitem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_List)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim start As Long = DateTime.Now.Ticks
                    cacheitem.Parameters = cacheitem.SQLParameters
                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheitem.QueryTimeout,
                                .CommandText = cacheitem.ProcName
                        }

                        cmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' If MaxRows has no value the comparison is not True and nothing is cut.
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and the first 500 rows are kept.
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheitem.MaxRows.Value).CopyToDataTable
                        End If


                        cacheitem.MasterData = dt

                        ' Only a completed fill reaches this Add, so a failed query is never
                        ' cached and the next call runs it again.
                        CacheItemList.Add(cacheitem)

                        cacheitem.Finalise(errMsg, start, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' Exceptions are not rethrown here; they are handed to Finalise, and the
                        ' item's Success is checked after the block.
                        cacheitem.Finalise(errMsg, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheitem.Finalise(errMsg, start, Nothing, ex, Nothing, False)
                    Finally
                        If Not conn Is Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    If Not cacheitem.Success Then
                        Return cacheitem
                    End If

                End If

                If cacheitem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
                End If

                Return cacheitem

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Query Params"
        Property TaxReturnID As Integer?

        ''' <summary>
        ''' Rebuilt on each read from TaxReturnID, so the command gets the value current at fetch
        ''' time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            MyBase.New()
            Me.TaxReturnID = TaxReturnID
        End Sub

    End Class

    Public Module Fields
        Public CREDITAMT As String = "CREDITAMT"
        Public CREDITDATE As String = "CREDITDATE"
        Public TAXADVANCECHILDTAXCREDITID As String = "TAXADVANCECHILDTAXCREDITID"
        Public TAXRETURNID As String = "TAXRETURNID"
    End Module

End Namespace
