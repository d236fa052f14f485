' Holds one cached result of the TaxReturn_PropertyIncome query, keyed by TaxReturnID, and builds
' the stored-procedure parameter from that key. ApplyLinq creates a new item that carries over
' this item's cache metadata. It fills the new item's MasterData from this item's table, keeping
' only the rows whose client IDs the web user's row security allows. The cached table itself is
' never handed out.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_PropertyIncome
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " attributes for TaxReturn_PropertyIncome "
    Public Property TaxReturnID As Integer?
#End Region

    ''' <summary>
    ''' A new list is built on each read, so it always reflects the current TaxReturnID, and a
    ''' Nothing key is passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, but in a separate new list, so callers can add
    ''' to it without touching that list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim paramList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Without a WebUID the result is a full copy of MasterData. With one, a row is kept when its
    ''' CLIENTID is null or appears in the distinct client IDs that RowSecurity returns for that
    ''' user.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim newCacheItem As New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

        Dim ClientIDRowSecurity As New List(Of Integer?)
        If WebUID IsNot Nothing Then
            ClientIDRowSecurity = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID IsNot Nothing Then
            Dim linqDataRows As IEnumerable(Of System.Data.DataRow)
            Try

                linqDataRows = From row In MasterData.AsEnumerable
                               Where (If(WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, ClientIDRowSecurity.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                               Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_PropertyIncome", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row passes the filter, Clone
            ' supplies an empty table with the same columns.
            If linqDataRows IsNot Nothing AndAlso linqDataRows.Count > 0 Then
                newCacheItem.MasterData = linqDataRows.CopyToDataTable
            Else
                newCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            newCacheItem.MasterData = Me.MasterData.Copy
        End If
        Return newCacheItem
    End Function
End Class
End Namespace
