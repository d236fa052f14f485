' Column names of the TaxHousehold_CodeGen result; ApplyLinq reads ISALLSPOUSE and ISALLTAXPAYER
' from here to filter rows.
Namespace DAL.Silos.TaxHousehold_CodeGen
  Public Module Fields
    Public FIRSTNAME As String = "FIRSTNAME"
    Public LASTNAME As String = "LASTNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public CCHTAXRELATIONSHIPNAME As String = "CCHTAXRELATIONSHIPNAME"
    Public ISHOUSEHOLDFULLYEAR As String = "ISHOUSEHOLDFULLYEAR"
    Public ENDDATEUSTEXT As String = "ENDDATEUSTEXT"
    Public ISALLSPOUSE As String = "ISALLSPOUSE"
    Public ISALLTAXPAYER As String = "ISALLTAXPAYER"
    Public STARTDATEUSTEXT As String = "STARTDATEUSTEXT"
  End Module
End Namespace
