' Column names of the simple list; ApplyLinq reads CLIENTID to filter rows by the caller's
' permitted clients.
Namespace DAL.Silos.TaxInterest_NonUSSimpleList
  Public Module Fields
    
    Public CLIENTID as String = "CLIENTID"
    Public TAXINTERESTFULLNAME as String = "TAXINTERESTFULLNAME"
    Public TAXINTERESTID as String = "TAXINTERESTID"
    Public TAXRETURNID as String = "TAXRETURNID"
    Public TRAFFICLIGHTID as String = "TRAFFICLIGHTID"
    
  End Module
End Namespace
