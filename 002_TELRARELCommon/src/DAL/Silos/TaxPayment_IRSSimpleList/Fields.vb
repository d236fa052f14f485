' Column-name strings for the result rows; CacheItem.ApplyLinq reads CLIENTID to filter rows by
' client.
Namespace DAL.Silos.TaxPayment_IRSSimpleList
Public Module Fields

	Public CLIENTID As String = "CLIENTID"
	Public TAXPAYMENTFULLNAME As String = "TAXPAYMENTFULLNAME"
	Public TAXPAYMENTID As String = "TAXPAYMENTID"
	Public TAXRETURNID As String = "TAXRETURNID"

End Module
End Namespace
