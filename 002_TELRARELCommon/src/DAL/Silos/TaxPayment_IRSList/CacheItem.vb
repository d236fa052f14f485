' Carries the TaxReturnID that keys a TaxPayment_IRSList cache entry, and turns it into the single
' stored procedure parameter. API.Get matches cached entries by TaxReturnID and adds SQLParameters
' to each command.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxPayment_IRSList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties - Parameter"

    Public Property TaxReturnID() As Integer?

#End Region


#Region "Properties - Stored Proc Parameters"

    ''' <summary>
    ''' A new list is built on each read, so every command receives its own list. A TaxReturnID of
    ''' Nothing is still passed.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(
    ByVal TaxReturnID As Integer?
    )

        '  Properties
        Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

End Class
End Namespace
