' Adds the two lookup keys of a TaxPropertyImprovement_SimpleList request to the shared Framework
' cache item, builds their parameters and narrows cached rows for a single caller. The API can
' hand back a cached item with more rows than were asked for, for example one cached with no keys.
' ApplyLinq then builds a new item that carries the caller's keys and only the rows that caller
' may see, and it leaves the cached item and its table unchanged.
Namespace DAL.Silos.TaxPropertyImprovement_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxPropertyID As Integer?, ByVal TaxReturnID As Integer?)
        Me.TaxPropertyID = TaxPropertyID
        Me.TaxReturnID = TaxReturnID

    End Sub

#Region "ContextFields"

    Public Property TaxPropertyID() As Integer?
    Public Property TaxReturnID() As Integer?

#End Region

    ''' <summary>
    ''' Builds a new list on each read, with one Int input parameter per key.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
              Helpers.ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID),
              Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
              }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result = New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Function ApplyLinq(ByVal TaxPropertyID As Integer?,
                            ByVal TaxReturnID As Integer?,
                            ByVal WebUID? As Integer) As CacheItem

        ' The initializer overwrites the keys passed to the constructor with the caller's keys, so
        ' the returned item describes the request, while its cache metadata is copied from this
        ' item.
        Dim newCacheItem = New CacheItem(Me.TaxPropertyID, Me.TaxReturnID) With {.TaxPropertyID = TaxPropertyID,
                                                                                       .TaxReturnID = TaxReturnID,
                                                                                       .CacheItemID = CacheItemID,
                                                                                       .CacheExpiryMins = CacheExpiryMins,
                                                                                       .ExpiryDateTime = ExpiryDateTime,
                                                                                       .ProcName = ProcName,
                                                                                       .RootName = RootName,
                                                                                       .RootDisplayName = RootDisplayName,
                                                                                       .IsMaxRows = IsMaxRows}

        Dim clientIDs As New List(Of Integer?)
        ' Without a WebUID the list stays empty and is never consulted; with one, it holds the
        ' distinct CLIENTID values that RowSecurity returns for that user.
        If WebUID IsNot Nothing Then clientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing,
                                                                                      WebUID,
                                                                                      False,
                                                                                      True).Data, RowSecurity.Fields.CLIENTID)

        If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

            Dim result As IEnumerable(Of DataRow)
            Try
                ' A row passes when no WebUID was given or its CLIENTID is null or in clientIDs,
                ' and each non-null key equals the matching column. Example: clientIDs {3, 7} and
                ' TaxPropertyID 12 keep the rows with TAXPROPERTYID 12 whose CLIENTID is 3, 7 or
                ' null. The query is deferred and runs at the Count below.
                result = From row In MasterData.AsEnumerable Where
                         (WebUID Is Nothing OrElse If(Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                                      clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                                      True) = True) AndAlso
                         ((newCacheItem.TaxPropertyID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXPROPERTYID) = newCacheItem.TaxPropertyID) AndAlso
                          (newCacheItem.TaxReturnID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXRETURNID) = newCacheItem.TaxReturnID))
                Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxPropertyImprovement_SimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches the item gets a
            ' Clone instead, with the same columns and no rows.
            If result IsNot Nothing AndAlso result.Count > 0 Then
                newCacheItem.MasterData = result.CopyToDataTable
            Else
                newCacheItem.MasterData = MasterData.Clone
            End If

        Else

            ' Copy gives the new item its own table with both schema and rows.
            newCacheItem.MasterData = MasterData.Copy

        End If

        Return newCacheItem

    End Function

End Class
End Namespace
