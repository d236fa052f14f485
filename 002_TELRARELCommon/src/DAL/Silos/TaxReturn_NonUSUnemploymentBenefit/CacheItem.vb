' Holds a tax return key and one result table for this silo, and produces per-user copies of that
' table. SQLParameters turns TaxReturnID into the single stored-procedure parameter. ApplyLinq
' copies the item's metadata into a new CacheItem and gives that copy its own MasterData. When a
' WebUID is given, the copy keeps only the rows whose client the user may see according to row
' security. Otherwise the copy gets every row.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxReturn_NonUSUnemploymentBenefit
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?
    ''' <summary>
    ''' Builds a new single-parameter list on every read, so each command gets its own parameter
    ''' objects.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property
    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lst As List(Of SqlParameter) = New List(Of SqlParameter)
            lst.AddRange(SQLParameters)
            Return lst
        End Get
    End Property
    Sub New()
    End Sub
    Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub
    ''' <summary>
    ''' The returned item is a new object, and this item's MasterData is not changed.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        Dim item As New CacheItem(TaxReturnID) With {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }
        Dim ClientIDs As New List(Of Integer?)
        If WebUID.HasValue Then
            ' Distinct CLIENTID values that row security returns for this user.
            ClientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
        End If
        If WebUID.HasValue Then
            Dim results As IEnumerable(Of DataRow)
            Try
                ' A row whose CLIENTID is null is always kept; otherwise the row is kept only if
                ' its client is in ClientIDs. For example, with ClientIDs {3,5}, rows with
                ' CLIENTID 3, 7 and null keep 3 and null.
                results = From row In MasterData
                          Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                          Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_NonUSUnemploymentBenefit", ex)
            End Try
            ' CopyToDataTable rejects an empty sequence, so an empty result uses Clone instead,
            ' which keeps the schema with no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                item.MasterData = results.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If
        Else
            item.MasterData = MasterData.Copy
        End If
        Return item
    End Function
End Class
End Namespace
