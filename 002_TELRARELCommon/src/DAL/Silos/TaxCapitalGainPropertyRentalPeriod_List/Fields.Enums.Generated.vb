' Column names of the list procedure's result rows, a subset of the full rental-period record's
' fields.
Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List
Public Module Fields
   Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
   Public TAXCAPITALGAINPROPERTYRENTALPERIODID As String = "TAXCAPITALGAINPROPERTYRENTALPERIODID"
   Public CLIENTID As String = "CLIENTID"
   Public RENTALPERIODFULLNAME As String = "RENTALPERIODFULLNAME"
End Module
End Namespace
