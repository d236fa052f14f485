' Holds one cached provider type result set and filters it in memory. The nullable ProviderTypeID
' is used twice: it builds the stored procedure parameter list, and ApplyLinq uses it to pick
' rows. ApplyLinq does not change the cached item. It returns a new item that carries the cached
' metadata and only the matching MasterData rows, so MasterData must be loaded before ApplyLinq is
' called.
Imports Microsoft.Data

Namespace DAL.Silos.ProviderType
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    ''' <summary>
    ''' When Nothing, ApplyLinq keeps every row instead of filtering.
    ''' </summary>
    Public Property ProviderTypeID As Integer?
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Builds a new list on each read, with one parameter named ProviderTypeID.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("ProviderTypeID", SqlDbType.Int, ParameterDirection.Input, ProviderTypeID)}
        End Get
    End Property
    ''' <summary>
    ''' Copies SQLParameters into a separate list, and ApplyLinq uses its count to decide whether to
    ''' filter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property


#End Region

#Region "New"
    Public Sub New()
    End Sub
    Public Sub New(ProviderTypeID As Integer?)
        Me.ProviderTypeID = ProviderTypeID
    End Sub
#End Region

#Region "ApplyLinq"
    Public Function ApplyLinq(ProviderTypeID As Integer?) As CacheItem
        Dim result As New CacheItem(Me.ProviderTypeID)
        ' The result takes the requested filter value, not the cached one, while the lines below
        ' copy the cache identity, expiry and IsMaxRows so the filtered copy reports the same
        ' origin.
        result.ProviderTypeID = ProviderTypeID

        result.CacheItemID = Me.CacheItemID
        result.CacheExpiryMins = Me.CacheExpiryMins
        result.ExpiryDateTime = Me.ExpiryDateTime
        result.ProcName = Me.ProcName
        result.RootName = Me.RootName
        result.RootDisplayName = Me.RootDisplayName
        result.IsMaxRows = Me.IsMaxRows

        '********************************************
        ' Linq filtering to bring back a dataTable
        '          of exact matches
        '********************************************
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing argument keeps all rows; otherwise only rows whose PROVIDERTYPEID
                ' equals it are kept, e.g. cached IDs 1, 3, 3 filtered by 3 give two rows.
                rows = (From row In Me.MasterData
                    Where (If(result.ProviderTypeID Is Nothing, True, row.Field(Of Int32?)(Fields.PROVIDERTYPEID) = result.ProviderTypeID))
                    Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ProviderType", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no match (e.g. filtering by 5 above)
            ' returns Clone, an empty table with the same columns.
            If rows IsNot Nothing AndAlso rows.Count > 0
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = Me.MasterData.Clone
            End If
        Else
            result.MasterData = Me.MasterData.Copy
        End If

        Return result

    End Function
#End Region

End Class
End Namespace
