' Names for the columns of the tax interest list, each value the same text as its member name.
' They are public fields, not constants, so any code in the program can reassign them at run time.
Namespace DAL.Silos.TaxInterest_NonUSList
  Public Module Fields
    
    Public BANKACCOUNTNO as String = "BANKACCOUNTNO"
    Public BANKNAME as String = "BANKNAME"
    Public CLIENTID as String = "CLIENTID"
    Public COUNTRYNAME as String = "COUNTRYNAME"
    Public CURRENCYCODE as String = "CURRENCYCODE"
    Public INTERESTAMT as String = "INTERESTAMT"
    Public TAXAMT as String = "TAXAMT"
    Public TAXINTERESTID as String = "TAXINTERESTID"
    Public TAXRETURNID as String = "TAXRETURNID"
    Public TSJTYPENAME as String = "TSJTYPENAME"
    Public USDINTERESTAMT as String = "USDINTERESTAMT"
    Public USDTAXAMT as String = "USDTAXAMT"
    
    Public QUESTIONSTATUSNAME as String = "QUESTIONSTATUSNAME"
    
    Public TRAFFICLIGHTID as String = "TRAFFICLIGHTID"
    
    Public EXCHANGERATETEXT as String = "EXCHANGERATETEXT"
    
  End Module
End Namespace
