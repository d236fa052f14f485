' Holds one TaxPaymentType query result: the optional TaxPaymentTypeID that scopes the
' stored-procedure call, the parameters built from it, and the MasterData table inherited from the
' framework CacheItem. API.Get caches these items, and ApplyLinq builds the per-call result that
' Get returns. That result is a new item that carries the requested ID and the cached metadata,
' with rows filtered to that ID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxPaymentType
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxPaymentTypeID As System.Nullable(Of Integer)

    ''' <summary>
    ''' The list is rebuilt on every read, so the stored Parameters and the command each receive
    ''' their own SqlParameter objects rather than sharing one.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("TaxPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentTypeID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim CurrentParameters As New List(Of SqlParameter)
            CurrentParameters.AddRange(SQLParameters)

            Return CurrentParameters
        End Get
    End Property

    Sub New()
        MyBase.New
    End Sub

    Sub New(
            TaxPaymentTypeID As System.Nullable(Of Integer)
            )
        Me.TaxPaymentTypeID = TaxPaymentTypeID
    End Sub

    Public Function ApplyLinq(
            TaxPaymentTypeID As System.Nullable(Of Integer)
        ) As CacheItem
        ' The new item starts with this item's ID and is then set to the requested ID, which
        ' drives the row filter below.
        Dim LinqCacheItem As New CacheItem(Me.TaxPaymentTypeID)
        LinqCacheItem.TaxPaymentTypeID = TaxPaymentTypeID

        LinqCacheItem.CacheItemID = Me.CacheItemID
        LinqCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        LinqCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        LinqCacheItem.ProcName = Me.ProcName
        LinqCacheItem.RootName = Me.RootName
        LinqCacheItem.RootDisplayName = Me.RootDisplayName
        LinqCacheItem.IsMaxRows = Me.IsMaxRows
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing request keeps every row. Otherwise only rows whose TAXPAYMENTTYPEID
                ' equals the request are kept; a cached full list filtered by 3 keeps only ID 3's
                ' rows.
                rows = Me.MasterData.AsEnumerable.Where(Function(row)
                                                            Return ((LinqCacheItem.TaxPaymentTypeID Is Nothing OrElse row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxPaymentType.Fields.TAXPAYMENTTYPEID) = LinqCacheItem.TaxPaymentTypeID))
                                                        End Function).Select(Function(row) row)
            Catch ex As Exception
                Throw (New Exception("Linq filtering exception for " & "TaxPaymentType", ex))
            End Try
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                LinqCacheItem.MasterData = rows.CopyToDataTable()
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result
                ' is an empty table with the cached schema instead.
                LinqCacheItem.MasterData = Me.MasterData.Clone
            End If

        Else
            ' Copy duplicates both schema and rows, so edits to the result do not reach the cached
            ' table.
            LinqCacheItem.MasterData = Me.MasterData.Copy
        End If
        Return LinqCacheItem
    End Function

End Class
End Namespace
