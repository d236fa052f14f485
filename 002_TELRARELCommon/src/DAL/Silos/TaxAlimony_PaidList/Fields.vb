' Holds the column-name strings for TaxAlimony_PaidList rows, each value equal to its member's
' name. They are Public fields rather than Const, so they can be reassigned at runtime. Any name
' that doesn't exactly match a column makes DataRow lookups throw.
Namespace DAL.Silos.TaxAlimony_PaidList
Public Module Fields

    Public AGREEMENTDATE As String = "AGREEMENTDATE"
    Public ALIMONYAMT As String = "ALIMONYAMT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public SOCIALSECURITYNO As String = "SOCIALSECURITYNO"
    Public TAXALIMONYID As String = "TAXALIMONYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USDALIMONYAMT As String = "USDALIMONYAMT"
    'findings ********************************
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

End Module
End Namespace
