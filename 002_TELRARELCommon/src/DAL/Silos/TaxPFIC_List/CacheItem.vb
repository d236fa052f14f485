' Cache entry for TaxPFIC_List, keyed by a nullable TaxReturnID that is sent as the procedure's
' only parameter.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As System.Int32?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Builds a new single-item list on every read, with TaxReturnID passed as an Int
            ' input.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Returns a separate copy of the same parameters, with nothing added.
            Dim retVal As New List(Of SqlParameter)
            retVal.AddRange(SQLParameters)
            Return retVal
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As System.Int32?)
        Me.TaxReturnID = TaxReturnID
    End Sub

End Class
End Namespace
