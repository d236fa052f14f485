' Names the columns of the TaxInterest result rows, so code can read DataRow fields without
' repeating string literals. CacheItem.ApplyLinq reads CLIENTID through this module when it
' applies row security. The members are public module fields, not constants, so any code can
' reassign them. Every lookup that uses a field would then read whatever column name it was given.
Namespace DAL.Silos.TaxInterest
Public Module Fields

    Public BANKACCOUNTNO As String = "BANKACCOUNTNO"
    Public BANKNAME As String = "BANKNAME"
    ''' <summary>
    ''' This is the column that ApplyLinq matches against the user's RowSecurity client IDs.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public COUNTRYID As String = "COUNTRYID"
    Public CURRENCYID As String = "CURRENCYID"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public INTERESTAMT As String = "INTERESTAMT"
    Public TAXAMT As String = "TAXAMT"
    Public TAXINTERESTID As String = "TAXINTERESTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public VERSIONNO As String = "VERSIONNO"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXINTERESTFULLNAME As String = "TAXINTERESTFULLNAME"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public USDINTERESTAMT As String = "USDINTERESTAMT"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public FORM1099YNANSWERID As String = "FORM1099YNANSWERID"
    Public PRIORYEARINTERESTAMTUSD As String = "PRIORYEARINTERESTAMTUSD"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public FORM1099YNANSWERID_ISNOTYES As String = "FORM1099YNANSWERID_ISNOTYES"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

End Module
End Namespace
