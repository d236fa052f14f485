Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Enumerations
Imports Microsoft.Data.SqlClient.SqlParameter
Imports Microsoft.Data.SqlClient
Imports System.Xml
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports Newtonsoft.Json
Imports TELRAREL.Common.DAL.Framework.Extensions
Imports System.Data
Imports TELRAREL.Common.DTO
Imports TELRAREL.Common.DAL.Framework.DTO
Imports TELRAREL.Common.DAL.Framework.DALExtensions
Imports TELRAREL.Common.DAL.Framework.DBUser
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentVehicle

Namespace DAL.Silos.TaxReturn_USSelfEmploymentVehicle

''' <summary>
''' Class for querying the TaxReturn_USSelfEmploymentVehicle table
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' [Internal] The collection holding a list of all the current cache items associated with this table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' [Internal] The name of the Cache
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheName As String = "TaxReturn_USSelfEmploymentVehicle"

    ''' <summary>
    ''' [API] Indicates whether or not a Cache Item exists in the cache for the specific ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' This is true only when exactly one item has the ID. Two matching items give False.
            Return (From item In CacheItemList Where item.CacheItemID = id Select item).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' [API] Get the data
    ''' </summary>
    ''' <param name="TaxReturnID"></param>
    ''' <param name="WebUID">Leave this Optional Parameter as is, and it will automatically apply Row Level Security to the result. Used by StoredProcs without LINQ filtering.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        ' Create a Cache Item object to hold & manage the result
        Dim result As New CacheItem(TaxReturnID)
        result.ProcName = "usp_GetTaxReturn_USSelfEmploymentVehicle"
        result.RootName = "TaxReturn_USSelfEmploymentVehicle"
        result.RootDisplayName = "TDO"
        ' Build up a base dataset to hold the results
        Dim dtb As DataTable
        'Record the User name
        Dim strUserName As String = Nothing
        'Record the Last Activity Date & Time
        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            ' With row security on, a call without WebUID returns before any cache lookup or
            ' query.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                ' IS ROW LEVEL SECURITY (RLS)
                ' but the key param has not been passed as an application was not present. As such, we will return no data
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            ElseIf WebUID IsNot Nothing Then
                '1. Get the User Name. EncompassUtility should be the only thing sending in the WebUserID
                Dim userRes = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userRes.Success Then
                    result.Finalise(strUserName, Nothing, userRes.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' The user lookup must return at least one row. Errors here escape Get, because
                ' the outer Try has only a Finally.
                strUserName = userRes.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            ' Clean out all the expired cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Check if the same cache exists
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Items are checked latest expiry first, so the freshest match is reused.
                ' Truncated items are reused as well, and the max-rows notice below is raised
                ' again for them.
                If item.IsMaxRows AndAlso GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    ' The cache was only able to store a subset of items, and this was one of them!
                    result = item
                    Exit For
                ElseIf GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    ' The cache can cover the whole query
                    result = item
                    Exit For
                End If
            Next

            ' If the cache doesn't exist, build it
            If result.MasterData Is Nothing Then
                ' Instantiate the various settings
                result.CacheItemID = Date.Now().Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USSelfEmploymentVehicle)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USSelfEmploymentVehicle)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USSelfEmploymentVehicle)
                Dim myConnection As New Framework.Connection
                Dim cmdSQL As SqlCommand
                Dim adp As New SqlDataAdapter
                dtb = New DataTable
                Dim startTicks As Long = Date.Now().Ticks
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not myConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(myConnection.ConnectionError)
                    cmdSQL = New SqlCommand With {.Connection = myConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    ' SQLParameters builds new SqlParameter objects on every read, and a
                    ' SqlParameter can belong to only one command's collection. So the list stored
                    ' in Parameters is not the one attached here.
                    cmdSQL.Parameters.AddRange(result.SQLParameters.ToArray)
                    adp.SelectCommand = cmdSQL
                    ' This code iterates faster due to the 'BeginLoadData'
                    dtb.BeginLoadData()
                    adp.Fill(dtb)
                    dtb.EndLoadData()
                    ' MAX ROWS
                    If dtb.Rows.Count > result.MaxRows Then
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and the item is flagged. If MaxRows is 0, CopyToDataTable throws on
                        ' the empty sequence and the general Catch turns this into a failed
                        ' result.
                        result.IsMaxRows = True
                        dtb = dtb.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    ' Set the Master Data for the Cache Item
                    result.MasterData = dtb
                    ' Only a table that filled without an exception reaches the cache. A failed
                    ' fetch leaves the cache unchanged, and the next call queries again.
                    CacheItemList.Add(result)
                    ' Finalise the item. This will clone the MasterList, apply row level security and stamp other info
                    result.Finalise(strUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    result.Finalise(strUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(strUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    myConnection?.CloseConn()
                    myConnection.Dispose()
                    adp.Dispose()
                End Try
                ' A failed fetch returns before row filtering and the max-rows notice.
                If Not result.Success Then
                    Return result
                End If
            End If
            ' Apply the LINQ
            If result.IsMaxRows Then
                ' The cache is only holding a subset of the ID. We need to display a message to the user to inform them
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' Callers never get the cached item itself. ApplyLinq returns a new CacheItem with its
            ' own table, so editing the result leaves the cached MasterData untouched.
            Return result.ApplyLinq(WebUID)
        Finally
            ' This runs on every exit, including the early returns that happen before the
            ' hourglass is shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

Public Class CacheItem

    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                                    CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim param As New List(Of SqlParameter)
            param.AddRange(SQLParameters)
            Return param
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' [Internal] Apply LINQ filtering based on the parameters specific to the stored proc
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

        ' Only the fields below are carried over. MaxRows, QueryTimeout and Parameters are not
        ' copied.
        Dim result As New CacheItem(TaxReturnID)
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        '' ROW LEVEL SECURITY
        Dim clientidList As New List(Of Integer?)
        ' Allowed client IDs are read from row security on every call, so they are never served
        ' from this cache.
        If WebUID IsNot Nothing Then clientidList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        If WebUID IsNot Nothing Then
            Dim whereRes As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are always kept. For example, with allowed clients {3,
                ' 7}, rows for client 3, client 7 and null are kept, and a row for client 5 is
                ' dropped.
                whereRes = (From row In MasterData
                  Where If(WebUID Is Nothing, True,
                      If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientidList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                          Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_USSelfEmploymentVehicle", ex)
            End Try

            ' When no row matches, Clone gives an empty table with the same columns, because
            ' CopyToDataTable throws on an empty sequence.
            If whereRes IsNot Nothing AndAlso whereRes.Count > 0 Then
                result.MasterData = whereRes.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Without WebUID the whole cached table is copied unfiltered. Get reaches this only
            ' when row security is off.
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class

Public Module Fields
    ''' <summary>
    ''' These must match the column names the stored procedure returns. CLIENTID drives row-level
    ''' filtering.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public WINSCREENID As String = "WINSCREENID"
    Public HASTAXSELFEMPLOYMENTVEHICLE_US As String = "HASTAXSELFEMPLOYMENTVEHICLE_US"
End Module

End Namespace
