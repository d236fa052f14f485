' Cache entry for TaxPFIC_SimpleList, keyed by two nullable IDs and a Boolean flag. The API
' compares these keys when reusing items and sends them as the procedure's three parameters.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxPFICID As System.Int32?
    Public Property TaxReturnID As System.Int32?
    ''' <summary>
    ''' Not nullable, so an item built with the parameterless constructor holds False, which the
    ''' API's reuse test treats as accepting either request value.
    ''' </summary>
    Public Property SaleInCapitalGain_IsNo As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Builds a new list on each read; the flag is sent as a Bit.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID),
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                ParameterHelper.CreateParameter("SaleInCapitalGain_IsNo", SqlDbType.Bit, ParameterDirection.Input, SaleInCapitalGain_IsNo)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim retVal As New List(Of SqlParameter)
            retVal.AddRange(SQLParameters)
            Return retVal
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxPFICID As System.Int32?, TaxReturnID As Int32?, SaleInCapitalGain_IsNo As Boolean)
        Me.TaxPFICID = TaxPFICID
        Me.TaxReturnID = TaxReturnID
        Me.SaleInCapitalGain_IsNo = SaleInCapitalGain_IsNo
    End Sub

End Class
End Namespace
