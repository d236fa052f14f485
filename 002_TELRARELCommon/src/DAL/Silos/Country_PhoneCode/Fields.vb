' Column names of the Country_PhoneCode result set, used when filtering cached rows.
Namespace DAL.Silos.Country_PhoneCode
  Public Module Fields
    Public COUNTRYID As String = "COUNTRYID"
    Public DISPLAYPHONECODE As String = "DISPLAYPHONECODE"
  End Module
End Namespace
