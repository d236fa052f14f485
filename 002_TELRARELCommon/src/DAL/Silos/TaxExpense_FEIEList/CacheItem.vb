' Cache entry for the FEIE list query that extends the framework cache item with a TaxReturnID
' key. Get compares this key against cached entries, and the same value is sent to the stored
' procedure as its only Int input parameter. SQLParameters builds a new parameter list on every
' read.
Imports Microsoft.Data.SqlClient
Imports F = TELRAREL.Common.DAL.Framework
Imports H = TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxExpense_FEIEList
Public Class CacheItem
    Inherits F.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                H.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single TaxReturnID parameter as SQLParameters, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

End Class
End Namespace
