' Names the columns of the TaxHomeHistory_List result, so callers can read row fields by constant.
Namespace DAL.Silos.TaxHomeHistory_List

  Public Module Fields
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public ENDDATE As String = "ENDDATE"
    Public STARTDATE As String = "STARTDATE"
    Public TAXHOMEHISTORYID As String = "TAXHOMEHISTORYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
  End Module

End Namespace
