' Builds per-user views of a cached Client result set that is keyed by an optional ClientID.
' SQLParameters turns the ClientID into the stored procedure's only input. ApplyLinq copies the
' item's cache metadata into a new CacheItem. That item's MasterData is either a full copy or only
' the rows the given WebUID may see through row security. The source item is left unchanged.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Silos.RowSecurity

Namespace DAL.Silos.Client

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties (Table Fields)"

    Public Property ClientID As Integer?

#End Region

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Each read builds a new list and a new parameter. A null ClientID is passed as it is
            ' to ParameterHelper.CreateParameter.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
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

    Public Function ApplyLinq(
            WebUID As Integer?
            ) As Client.CacheItem

        ' Only these metadata fields carry over; MasterData is set below from filtered or copied
        ' rows.
        Dim lCacheItem As New Client.CacheItem(Me.ClientID) With {
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
        }

        Dim lClientIDList As New List(Of Integer?)
        ' The allowed set is the distinct CLIENTID values in this WebUID's row-security data.
        If WebUID.HasValue Then lClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        If WebUID.HasValue Then

            Dim lFilteredData As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are always kept, and other rows must be in the allowed
                ' set. Example: allowed {3, 7} with rows 3, 5 and null keeps 3 and null.
                lFilteredData = From row In Me.MasterData
                Where
                (If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, lClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                Select
                row
            Catch ex As Exception
                Throw New Exception(
                "Linq filtering exception for Client",
                ex)
            End Try

            ' The filter runs when Count and CopyToDataTable enumerate it. CopyToDataTable throws
            ' on an empty sequence, so when nothing matches, Clone gives the schema with no rows.
            If Not lFilteredData Is Nothing AndAlso lFilteredData.Count > 0 Then lCacheItem.MasterData = lFilteredData.CopyToDataTable Else lCacheItem.MasterData = Me.MasterData.Clone

        Else

            ' Copy duplicates schema and rows, so edits to the result never reach the cached
            ' table.
            lCacheItem.MasterData = Me.MasterData.Copy

        End If

        Return lCacheItem

    End Function

End Class

End Namespace
