Namespace DAL
Partial Public Class AppDBService

#Region "Names the screens give some silos"

    ''' <summary>
    ''' TaxAlimony_Paid.Editor checks its caches under these names; they are the silos its
    ''' DataBinder reads them from (TaxAlimony, Currency, TSJType).
    ''' </summary>
    Public ReadOnly Property TAXALIMONY_Get As Silos.TaxAlimony.API
        Get
            Return TaxAlimony
        End Get
    End Property
    Public ReadOnly Property Currency_Select As Silos.Currency.API
        Get
            Return Currency
        End Get
    End Property
    Public ReadOnly Property CLIENTTSJTYPES_Select As Silos.TSJType.API
        Get
            Return TSJType
        End Get
    End Property

#End Region

End Class
End Namespace
