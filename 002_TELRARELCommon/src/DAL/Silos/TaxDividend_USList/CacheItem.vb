' Cache entry for the dividend list that adds the TaxReturnID the API matches cached entries on.
' That ID also becomes the stored procedure's single input parameter, and both parameter
' properties build new lists on each read.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_USList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        ' SQL Parameters
        Property TaxReturnID As Integer?
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' A Nothing TaxReturnID is handed to CreateParameter as it is.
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
    End Class
End Namespace
