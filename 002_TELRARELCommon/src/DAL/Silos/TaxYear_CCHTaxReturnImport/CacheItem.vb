' Cache entry for the import query, which takes no parameters. Both parameter lists are always
' empty, so the stored procedure is called without arguments. The base CacheItem holds the data,
' expiry and metadata that the API fills in.
Imports Microsoft.Data

Namespace DAL.Silos.TaxYear_CCHTaxReturnImport

Public Class CacheItem

    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Public Properties "


#Region " Get Parameters "

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#End Region

#Region " New "

    Public Sub New()

    End Sub


#End Region

End Class

End Namespace
