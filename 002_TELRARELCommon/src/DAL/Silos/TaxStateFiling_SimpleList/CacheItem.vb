' Holds the parameters and fetched table of one TaxStateFiling_SimpleList request and produces
' per-caller views of it. SQLParameters builds the single TaxReturnID parameter sent to the stored
' procedure. ApplyLinq copies the item's metadata into a fresh item. Its MasterData is either a
' full copy or, when a WebUID is given, only the rows visible under that user's client row
' security.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxStateFiling_SimpleList
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxStateFiling_SimpleList

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            ' A Nothing TaxReturnID is still sent as a parameter. Each read builds new
            ' SqlParameter objects, so separate reads never share a parameter between two command
            ' collections.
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

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

        Dim item As New CacheItem(TaxReturnID)

        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        Dim _ClientIDs As New List(Of Integer?)

        'Apply Linq Filters?
        If WebUID.HasValue Then

            'Get DataLayer API instance
            Dim DataLayer = RENNONOR.DataLayer

            'Check for ClientID filters
            Dim RowSecCacheItem = DataLayer.RowSecurity.Get(Nothing, WebUID, False, True)
            ' The client IDs this user may see, taken without duplicates from the CLIENTID column
            ' of the row security data.
            _ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RowSecCacheItem.Data, RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then

            Dim rows As IEnumerable(Of DataRow)
            Try
                ' Rows with no CLIENTID pass for every user, and others pass only when their ID is
                ' in the user's list. Example: with IDs {3, 7}, rows with 3, 7 or a null CLIENTID
                ' stay and a row with 5 is dropped.
                rows = MasterData.AsEnumerable().Where(Function(row) (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse _ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxStateFiling_SimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match the result is an
            ' empty table with the master schema.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                item.MasterData = rows.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If

        Else
            ' Without a WebUID the whole table is copied, schema and data.
            item.MasterData = MasterData.Copy
        End If

        Return item

    End Function

End Class

End Namespace
