' Cache entry for the simple dividend list that carries the TaxReturnID used both for cache
' matching and as the stored procedure parameter, and produces per-user copies of its data.
' ApplyLinq never alters the cached item. It builds a new CacheItem with copied metadata and a
' table that is either a full copy or only the rows the user may see.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_USSimpleList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        ' SQL Parameters
        Property TaxReturnID As Integer?
        ''' <summary>
        ''' Builds a new single-parameter list on every read; a Nothing TaxReturnID is passed to
        ''' CreateParameter as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get
        End Property
        ' Linq Parameters
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property
        '
        Sub New()

        End Sub
        Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            ' Parameters, QueryTimeout and MaxRows are not carried onto the copy.
            Dim FilteredItem As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID,
                                                                 .CacheExpiryMins = CacheExpiryMins,
                                                                 .ExpiryDateTime = ExpiryDateTime,
                                                                 .ProcName = ProcName,
                                                                 .RootName = RootName,
                                                                 .RootDisplayName = RootDisplayName,
                                                                 .IsMaxRows = IsMaxRows}
            '
            Dim AllowedClientIDList As New List(Of Integer?)
            '
            If WebUID IsNot Nothing Then
                ' Distinct CLIENTID values from the user's row security records form the allow
                ' list.
                AllowedClientIDList = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If
            '
            If WebUID IsNot Nothing Then
                ' Use Linq to Filter
                Dim result As IEnumerable(Of DataRow)
                Try
                    ' Rows with a Nothing CLIENTID are always kept, and other rows only if their
                    ' CLIENTID is allowed. With 10 and 12 allowed, rows with CLIENTID 10, 11 and
                    ' Nothing leave 10 and Nothing.
                    result = From row As DataRow In
                                     MasterData
                                     Where If(WebUID IsNot Nothing AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                        AllowedClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True
                                     ) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxDividend_USSimpleList", ex)
                End Try
                If result IsNot Nothing AndAlso result.Count > 0 Then
                    FilteredItem.MasterData = result.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so when no rows pass, an empty
                    ' Clone with the same columns is used instead.
                    FilteredItem.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID the whole table is copied, so changes made by the caller do not
                ' reach the cached table.
                FilteredItem.MasterData = MasterData.Copy
            End If
            '
            Return FilteredItem
        End Function
    End Class
End Namespace
