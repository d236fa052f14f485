Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod
''' <summary>
''' Column names read from the loaded rows. CLIENTID must match the column used by the row-security
''' filter in ApplyLinq.
''' </summary>
Public Module Fields
   Public ENDDATE As String = "ENDDATE"
   Public STARTDATE As String = "STARTDATE"
   Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
   Public TAXCAPITALGAINPROPERTYRENTALPERIODID As String = "TAXCAPITALGAINPROPERTYRENTALPERIODID"
   Public CLIENTID As String = "CLIENTID"
   Public TAXRETURNID As String = "TAXRETURNID"
   Public RENTALPERIODFULLNAME As String = "RENTALPERIODFULLNAME"
   Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
End Module
End Namespace
