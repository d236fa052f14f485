' Names the columns of the TaxPayment_IRSList result rows for code that reads them by name. Each
' value equals its field name, and the Formatted group holds name columns rather than IDs.
Namespace DAL.Silos.TaxPayment_IRSList
Public Module Fields

#Region "Fields - Constants"

    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public TAXAMT As String = "TAXAMT"
    Public TAXDATE As String = "TAXDATE"
    Public TAXPAYMENTID As String = "TAXPAYMENTID"
    Public TAXRETURNID As String = "TAXRETURNID"

#End Region

#Region "Fields - Formatted"

    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public PAYMENTBASISTYPENAME As String = "PAYMENTBASISTYPENAME"
    Public TAXPAYMENTTYPENAME As String = "TAXPAYMENTTYPENAME"

#End Region

End Module
End Namespace
