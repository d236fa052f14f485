' Holds the TaxReturnID filter of one TaxProperty_GridList cache entry and turns it into
' stored-procedure parameters; the API's Get matches cached entries on TaxReturnID and adds
' SQLParameters to its command.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxProperty_GridList
Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Overloads Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Always yields exactly one parameter, TaxReturnID, even when its value is Nothing.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class
End Namespace
