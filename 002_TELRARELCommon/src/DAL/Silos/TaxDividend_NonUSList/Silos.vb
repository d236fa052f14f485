' Gives the column names of the result tables for the two non-US tax dividend lists, one module
' per list, so code reads row fields by these names rather than by literal strings.
Namespace DAL.Silos.TaxDividend_NonUSList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public DIVIDENDAMT As String = "DIVIDENDAMT"
    Public PAYERNAME As String = "PAYERNAME"
    Public TAXAMT As String = "TAXAMT"
    Public TAXDIVIDENDID As String = "TAXDIVIDENDID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USDDIVIDENDAMT As String = "USDDIVIDENDAMT"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace

Namespace DAL.Silos.TaxDividend_NonUSSimpleList
''' <summary>
''' Columns of the simplified list; ApplyLinq filters rows on its CLIENTID.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXDIVIDENDFULLNAME As String = "TAXDIVIDENDFULLNAME"
    Public TAXDIVIDENDID As String = "TAXDIVIDENDID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
