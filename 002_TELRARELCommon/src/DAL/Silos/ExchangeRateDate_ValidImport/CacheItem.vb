' Extends the framework cache item with the procedure's parameters. Each property read returns a
' new, empty list, so callers can modify a returned list without affecting the entry or the
' command.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.ExchangeRateDate_ValidImport
    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim col As New List(Of SqlParameter)
                col.AddRange(SQLParameters)
                Return col
            End Get
        End Property

    End Class
End Namespace
