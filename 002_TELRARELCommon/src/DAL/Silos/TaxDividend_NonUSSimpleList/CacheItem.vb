' Holds the TaxReturnID key and stored procedure parameter for a cached simplified non-US tax
' dividend list, and makes a separate copy of its data for each caller. API.Get reads
' SQLParameters on a cache miss. It returns ApplyLinq's result rather than the cached item, so the
' cached MasterData stays as it was loaded.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxDividend_NonUSSimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID As Integer?
#End Region

#Region "Properties - non serialized"
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Rebuilt on every read, so each caller gets its own list from a new CreateParameter
            ' call.
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqParameterList As New List(Of SqlParameter)
            linqParameterList.AddRange(SQLParameters)
            Return linqParameterList
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

#Region "Linq functions"
    ''' <summary>
    ''' Builds a new item carrying this item's ID, expiry, names and IsMaxRows, with MasterData
    ''' either filtered by the user's client IDs or fully copied.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As TaxDividend_NonUSSimpleList.CacheItem

        'Performs a Linq query on the data structure...

        'Copies the master load to an isolated cache load...
        Dim linqCacheItem = New TaxDividend_NonUSSimpleList.CacheItem(TaxReturnID) With
        {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        'Gets the client IDs the user may access...
        Dim clientIDs As New List(Of Integer?)
        ' Without WebUID, clientIDs stays empty and is never consulted.
        If WebUID.HasValue Then
            ' Distinct CLIENTID values from the user's row-security data decide which rows the
            ' user may see.
            clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        'Applies the Linq query to the copy...
        If WebUID.HasValue Then
            Dim baseResults As IEnumerable(Of DataRow)
            Try
                ' A row is kept when its CLIENTID is Nothing or is in clientIDs: with clientIDs
                ' {3, 7}, rows with CLIENTID 3, 5 and Nothing keep 3 and Nothing.
                baseResults = From row As DataRow In MasterData
                              Where (If(Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue, True, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                              Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxDividend_NonUSSimpleList", ex)
            End Try
            If Not baseResults Is Nothing AndAlso baseResults.Count > 0 Then
                linqCacheItem.MasterData = baseResults.CopyToDataTable
            Else
                ' Clone keeps the columns with no rows, because CopyToDataTable throws on an empty
                ' sequence.
                linqCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates the rows too, so a caller's changes never reach the cached table.
            linqCacheItem.MasterData = MasterData.Copy
        End If

        'Returns the Linq cache...
        Return linqCacheItem

    End Function
#End Region

End Class
End Namespace
