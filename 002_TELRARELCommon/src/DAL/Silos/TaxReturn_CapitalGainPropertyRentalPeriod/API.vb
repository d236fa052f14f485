' Fetches capital-gain property rental period rows for a tax return via a stored procedure and
' caches them per API instance. Get checks row security, looks up the caller's user name from
' WebUID, drops expired entries and reuses the newest cached entry with a matching TaxReturnID. A
' database call happens only on a miss, after which the rows are capped and the result is cached.
' What Get returns comes from ApplyLinq, a separate item rather than the cached one.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Lives as long as this instance; every Get call reads and prunes it, and entries leave only
    ''' once a sweep finds them expired.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_CapitalGainPropertyRentalPeriod"

    ''' <summary>
    ''' Gives False both when no entry has this ID and when more than one does.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' TaxReturnID picks the cached entry and feeds the procedure; WebUID feeds the user name
    ''' lookup and the client filter.
    ''' </summary>
    Public Function [Get](
                         Optional TaxReturnID As Nullable(Of Integer) = Nothing,
                         Optional WebUID As Nullable(Of Integer) = Nothing
                         ) As CacheItem

        Dim retVal As New CacheItem(TaxReturnID)
        retVal.ProcName = "usp_GetTaxReturn_CapitalGainPropertyRentalPeriod"
        retVal.RootName = "TaxReturn_CapitalGainPropertyRentalPeriod"
        retVal.RootDisplayName = "TDO"

        Dim userName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'Row Security from cache. Handles check for webUID.HasValue < RS is on TaxReturned and/or RS is on ClientID > Get RS from cache using WebUID
            If RENNONOR.IsRowSecurity = True AndAlso
               Not WebUID.HasValue Then

                ' Row security without a WebUID ends here: the item carries no data and is
                ' finalised with its last flag True, skipping cache and database.
                retVal.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return retVal
            End If

            'Set username to load only rows that belong to the user
            If WebUID.HasValue Then
                Dim ci = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not ci.Success Then
                    retVal.Finalise(userName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return retVal
                Else
                    ' Takes the user name from row 0, so a successful lookup must return at least
                    ' one row.
                    userName = ci.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If


            'Remove all expired items
            For n = 1 To CacheItemList.Count
                ' Count is fixed when the loop starts, so each existing entry is taken once and
                ' only unexpired ones are re-added; at 9:00 an entry expiring 8:45 is lost.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Get the latest request in date order and check if it matches the params
            For Each item As CacheItem In From i In CacheItemList
                                          Order By i.ExpiryDateTime Descending
                                          Select i

                'If it is max rows it can not be applied to a request that includes more rows
                If item.IsMaxRows Then
                    ' Entries are visited newest ExpiryDateTime first, so either branch settles on
                    ' the most recent one whose TaxReturnID passes GeneralHelpers.ExactMatch.
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        retVal = item
                        Exit For
                    End If

                    'Else if the date and filters are an exact match then just return this item
                ElseIf GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    retVal = item
                    Exit For
                End If
            Next

            'Load from DB if neccessary
            If retVal.MasterData Is Nothing Then

                retVal.CacheItemID = Date.Now.Ticks
                retVal.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainPropertyRentalPeriod)
                retVal.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainPropertyRentalPeriod)
                retVal.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_CapitalGainPropertyRentalPeriod)

                'Call the DB and fill the data table
                Dim conn As New Framework.Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim tickBefore = Date.Now.Ticks
                ' The stored Parameters list and the command's parameters are separate objects,
                ' since each read of SQLParameters creates new ones.
                retVal.Parameters = retVal.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Create the command
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = retVal.QueryTimeout,
                        .CommandText = retVal.ProcName
                        }
                    cmd.Parameters.AddRange(retVal.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()

                    'Execute SelectCommand
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Set the max rows warning
                    Dim foundRows As Integer = dt.Rows.Count
                    ' For example, MaxRows 200 with 350 rows found keeps rows 1 to 200 and sets
                    ' IsMaxRows; 150 rows found leaves the table whole.
                    If retVal.MaxRows IsNot Nothing AndAlso
                       foundRows > retVal.MaxRows Then
                        retVal.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(retVal.MaxRows.Value).CopyToDataTable
                    End If

                    'Cache the data
                    retVal.MasterData = dt
                    ' Reached only after a successful fill, so an exception leaves the cache
                    ' unchanged.
                    CacheItemList.Add(retVal)
                    retVal.Finalise(userName, tickBefore, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    retVal.Finalise(userName, tickBefore, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    retVal.Finalise(userName, tickBefore, Nothing, ex, Nothing, False)

                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' On failure the finalised item goes straight back, skipping the max rows handler
                ' and ApplyLinq.
                If Not retVal.Success Then Return retVal
            End If

            'Display Max rows warning if neccessary
            If retVal.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(retVal)

            'Apply Linq
            Return retVal.ApplyLinq(WebUID)

        Finally
            ' Also runs for cache hits and early returns, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
