' Holds one cached FEIE expense simple list result, keyed by a nullable TaxReturnID that
' SQLParameters passes to the stored procedure as its only input. The API caches these items
' unfiltered. ApplyLinq returns a new item with the same metadata and a fresh table, restricted by
' row security when a WebUID is given.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxExpense_FEIEExpenseSimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        Dim params As New List(Of SqlParameter)

        params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

        Return params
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

#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' The returned item never shares its DataTable with the cached one, because Copy, Clone and
    ''' CopyToDataTable all build new tables. Callers may change the result without touching the
    ''' cache.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        'create a copy of the item
        Dim _CacheItem As CacheItem = New CacheItem(Me.TaxReturnID)
        _CacheItem.CacheItemID = Me.CacheItemID
        _CacheItem.CacheExpiryMins = Me.CacheExpiryMins
        _CacheItem.ExpiryDateTime = Me.ExpiryDateTime
        _CacheItem.ProcName = Me.ProcName
        _CacheItem.RootName = Me.RootName
        _CacheItem.RootDisplayName = Me.RootDisplayName
        _CacheItem.IsMaxRows = Me.IsMaxRows

        Dim ClientIDs As New List(Of Integer?)

        If WebUID.HasValue Then
            ' The permitted client IDs are the distinct CLIENTID values of the RowSecurity data
            ' fetched for this WebUID.
            ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim rowFilter As IEnumerable(Of DataRow)

            Try
                rowFilter = From row In Me.MasterData
                    Where (Not WebUID.HasValue OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) _
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxExpense_FEIEExpenseSimpleList", ex)
            End Try

            ' Example: permitted clients {3} and rows with CLIENTID 3, 4 and 4 leave one row. Had
            ' none matched, Clone would give an empty table with the same columns, since
            ' CopyToDataTable throws on an empty sequence.
            If Not rowFilter Is Nothing AndAlso rowFilter.Count > 0 Then
                _CacheItem.MasterData = rowFilter.CopyToDataTable
            Else
                _CacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            _CacheItem.MasterData = Me.MasterData.Copy
        End If

        Return _CacheItem
    End Function

#End Region

End Class
End Namespace
