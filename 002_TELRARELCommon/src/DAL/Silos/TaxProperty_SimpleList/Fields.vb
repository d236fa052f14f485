' Column names of the tax-property simple list table, read through DataRow.Field.
' CacheItem.ApplyLinq filters on CLIENTID, TAXPROPERTYID, TAXRETURNID and both HAS flags.
Namespace DAL.Silos.TaxProperty_SimpleList

  Public Module Fields
    Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
    Public TAXPROPERTYID As String = "TAXPROPERTYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public CLIENTID As String = "CLIENTID"
    Public HASPROPERTYEXPENSE As String = "HASPROPERTYEXPENSE"
    Public HASPROPERTYIMPROVEMENT As String = "HASPROPERTYIMPROVEMENT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public TAXPROPERTYFULLNAME As String = "TAXPROPERTYFULLNAME"
    Public CURRENCYID As String = "CURRENCYID"
  End Module

End Namespace
