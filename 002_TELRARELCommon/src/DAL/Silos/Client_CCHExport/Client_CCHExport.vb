' Fetches the usp_GetClient_CCHExport result for an optional ClientID and caches results in
' memory, with one cache for each API instance. Get first sweeps expired items out of the
' BlockingCollection and then returns the latest-expiring item whose ClientID exactly matches.
' Only on a miss does it connect with the instance's credentials, fill a DataTable, cap it at
' MaxRows and add it to the cache. The hide and max-rows callbacks run for cache hits as well as
' fresh fetches. CacheItem carries the ClientID filter and builds the SQL parameter from it.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace DAL.Silos.Client_CCHExport

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' The default BlockingCollection is backed by ConcurrentQueue, so TryTake removes the oldest
    ''' item and Add appends. The expiry sweep relies on this to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Client_CCHExport.CacheItem)
    Friend Property CacheName As String = "Client_CCHExport"

    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True only when exactly one cached item has this ID; zero matches and several matches
            ' both give False.
            Return CacheItemList.
                Where(Function(item) item.CacheItemID = id).
                Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
            Optional ClientID As Integer? = Nothing
    ) As CacheItem

        Dim lCacheItem As New Client_CCHExport.CacheItem(
            ClientID
        )
        lCacheItem.ProcName = "usp_GetClient_CCHExport"
        lCacheItem.RootName = "Client_CCHExport"
        lCacheItem.RootDisplayName = "Client_CCHExport"

        Dim lSQLException As String = Nothing
        ' Stamped on every call, whether it is a hit or a miss.
        LastActivityDateTime = DateTime.Now

        Try
            '---------------------------------------------------------------------------------
            '-- First tidyup expired cache items...
            '-- Remove all the expired items...
            '---------------------------------------------------------------------------------
            For n = 1 To CacheItemList.Count
                Dim taken As Client_CCHExport.CacheItem = Nothing
                ' Each pass removes the front item and re-adds it at the back only if its
                ' ExpiryDateTime is still in the future. Looping Count times, with Count read once
                ' at the start, cycles every item once and drops the expired ones.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            '---------------------------------------------------------------------------------
            '-- Locate all items where cache is still valid and the parameters match...
            '---------------------------------------------------------------------------------

            For Each lItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Sorting by ExpiryDateTime descending makes the latest-expiring item win. Both
                ' branches take the first item whose ClientID exactly matches.
                If lItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(lItem.ClientID, ClientID) Then
                        lCacheItem = lItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(lItem.ClientID, ClientID) Then

                        lCacheItem = lItem
                        Exit For
                    End If
                End If
            Next

            '---------------------------------------------------------------------------------
            '-- Finally, if lCacheItem.MasterData is nothing, we know we have no cache 
            '-- so go to SQL...
            '---------------------------------------------------------------------------------
            If lCacheItem.MasterData Is Nothing Then

                ' On a miss, the current tick count becomes the item's ID. Timeout, expiry and row
                ' cap come from the settings for this procedure.
                lCacheItem.CacheItemID = DateTime.Now.Ticks
                lCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_CCHExport)
                lCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_CCHExport)
                lCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_CCHExport)

                '-------------------------------------------------------------
                '-- Go get the data...
                '-------------------------------------------------------------

                Dim lConnection As New Connection
                Dim lCommand As SqlCommand
                Dim lAdapter As New SqlDataAdapter
                Dim lMasterDT As New DataTable

                ' Taken before connecting, so the time passed to Finalise covers connection,
                ' execution and fill.
                Dim lExecTicks As Int64 = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on every read, so Parameters and
                ' the command hold separate instances. An SqlParameter can belong to only one
                ' command's collection.
                lCacheItem.Parameters = lCacheItem.SQLParameters
                Try
                    ShowDALHourGlass?.Invoke()
                    If Not lConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(lConnection.ConnectionError)
                    lCommand = New SqlCommand With {
                    .Connection = lConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = lCacheItem.QueryTimeout,
                    .CommandText = lCacheItem.ProcName}
                    lCommand.Parameters.AddRange(lCacheItem.SQLParameters.ToArray)

                    lAdapter.SelectCommand = lCommand
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads rows, and EndLoadData restores them.
                    lMasterDT.BeginLoadData()
                    lAdapter.Fill(lMasterDT)
                    lMasterDT.EndLoadData()

                    '-------------------------------------------------------------
                    '-- Has MaxRows been exceeded?
                    '-- If exceeded, ensure only MaxRows is returned...
                    '-------------------------------------------------------------
                    If lMasterDT.Rows.Count() > lCacheItem.MaxRows Then
                        ' Example: MaxRows 500 with 620 rows sets IsMaxRows and keeps the first
                        ' 500. If MaxRows has no value, the comparison yields Nothing, which If
                        ' treats as False, so nothing is trimmed.
                        lCacheItem.IsMaxRows = True
                        lMasterDT = lMasterDT.AsEnumerable.Take(lCacheItem.MaxRows.Value).CopyToDataTable
                    End If


                    lCacheItem.MasterData = lMasterDT

                    ' Only a fill that reaches this point is cached; failures go to the Catch
                    ' blocks and are never added.
                    CacheItemList.Add(lCacheItem)

                    lCacheItem.Finalise(lSQLException, lExecTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' Finalise takes the SqlException and general exceptions in different argument
                    ' positions.
                    lCacheItem.Finalise(lSQLException, lExecTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    lCacheItem.Finalise(lSQLException, lExecTicks, Nothing, ex, Nothing, False)
                Finally
                    lConnection?.CloseConn()
                    lConnection.Dispose()
                    lAdapter.Dispose()
                End Try

                ' A failed fetch returns here, before the max-rows callback.
                If Not lCacheItem.Success Then Return lCacheItem

            End If

            ' Runs for capped items whether they came from the cache or from SQL.
            If lCacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(lCacheItem)

            Return lCacheItem

        Finally
            ' Runs on every exit, including cache hits where the show callback was never invoked.
            HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class


#Region "CacheItem(s)"

Public Class CacheExpiry

End Class


''' <summary>
''' Holds the ClientID filter for one Client_CCHExport result; Get matches cached items on this
''' value alone.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties (Table Fields)"

    Public Property ClientID As Integer?

#End Region

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Each read builds a new list and a new parameter, which lets the command take its own
            ' instances.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Returns the same parameters as SQLParameters, in another new list.
            Dim lParameterList As New List(Of SqlParameter)
            lParameterList.AddRange(SQLParameters)
            Return lParameterList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
            ClientID As Integer?
            )
        Me.ClientID = ClientID
    End Sub

End Class

#End Region

End Namespace
