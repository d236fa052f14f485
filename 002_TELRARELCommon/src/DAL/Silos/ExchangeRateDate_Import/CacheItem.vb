' Cache item for the import read. Its parameter lists are always empty, and each property read
' builds a new list, so callers can change one freely.
Imports TELRAREL.Common.DAL.Silos.ExchangeRateDate_Import.Fields
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateDate_Import
Public Class CacheItem : Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Overloads hides the base member of the same name.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter)
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class
End Namespace
