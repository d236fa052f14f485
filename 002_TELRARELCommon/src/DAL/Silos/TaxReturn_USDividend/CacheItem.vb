' Holds one cached query result for the US dividend tax return data, keyed by an optional
' TaxReturnID that is also the procedure's only SQL parameter. ApplyLinq makes a copy for one
' caller: it carries over the cache metadata, then either copies every row or keeps only the rows
' whose client the given user may see.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_USDividend
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' Each read builds new SqlParameter objects, so every command gets its own instances,
            ' because a parameter can belong to only one collection.
            Return New List(Of SqlClient.SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim ParameterList As New List(Of SqlClient.SqlParameter)
            ParameterList.AddRange(SQLParameters)
            Return ParameterList
        End Get
    End Property

    Sub New()
    End Sub

    Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim CacheClientID As New List(Of Integer?)

        If WebUID.HasValue Then
            ' Distinct CLIENTID values from this user's row-security lookup; these are the clients
            ' whose rows survive the filter below.
            CacheClientID = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        Dim LinqCacheItem As CacheItem = New CacheItem(TaxReturnID)

        LinqCacheItem.CacheItemID = CacheItemID
        LinqCacheItem.CacheExpiryMins = CacheExpiryMins
        LinqCacheItem.ExpiryDateTime = ExpiryDateTime
        LinqCacheItem.ProcName = ProcName
        LinqCacheItem.RootName = RootName
        LinqCacheItem.RootDisplayName = RootDisplayName
        LinqCacheItem.IsMaxRows = IsMaxRows

        If WebUID.HasValue Then
            Dim test As EnumerableRowCollection(Of DataRow)
            Try
                test = MasterData.AsEnumerable.Where(
                    Function(row)
                        ' Rows with a null CLIENTID are always kept; other rows are kept only if
                        ' their client is in the list. Example: with the list {5, 7}, rows for
                        ' client 5 and rows with a null client are kept, and rows for client 9 are
                        ' dropped.
                        If WebUID.HasValue AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing Then
                            Return CacheClientID.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                        End If
                        Return True
                    End Function)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_USDividend", ex)
            End Try

            Dim rows As IEnumerable(Of DataRow) =
            From row In test
            Select row

            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                LinqCacheItem.MasterData = rows.CopyToDataTable
            Else
                ' When no row survives, Clone gives the same columns with no rows, so the caller
                ' still gets a well-formed table.
                LinqCacheItem.MasterData = MasterData.Clone
            End If
        Else
            LinqCacheItem.MasterData = MasterData.Copy
        End If

        Return LinqCacheItem

    End Function

End Class
End Namespace
