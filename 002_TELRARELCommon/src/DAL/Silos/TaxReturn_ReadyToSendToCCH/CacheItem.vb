' Cache entry type for the ready-to-send tax return silo, giving callers parameter lists for its
' query. Each property builds a new list on every read, so callers can change a returned list
' without affecting later reads.
Imports TELRAREL.Common.DAL.Framework
Imports System.Linq

Namespace DAL.Silos.TaxReturn_ReadyToSendToCCH
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
        }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result = New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
        }
            ' Copies in the SQL parameters, which are currently none, so this list also comes back
            ' empty.
            result.AddRange(SQLParameters)
            'result returns a cumulative total of the LINQ and SQL parameters.
            Return result
        End Get
    End Property

End Class
End Namespace
