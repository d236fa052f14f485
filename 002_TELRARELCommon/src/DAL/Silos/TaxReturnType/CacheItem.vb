' Supplies the parameters for a tax return type cache item: SQLParameters gives a new empty list
' on each read, and LinqParameters returns a copy of it.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturnType
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter)
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

End Class
End Namespace
