' Column names of the CurrencySeries result set; ApplyLinq filters on CURRENCYID and
' EXCHANGERATESOURCEID.
Namespace DAL.Silos.CurrencySeries
  Public Module Fields
    Public CURRENCYID As String = "CURRENCYID"
    Public CURRENCYSERIESID As String = "CURRENCYSERIESID"
    Public CURRENCYSERIESNAME As String = "CURRENCYSERIESNAME"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public EXCHANGERATESOURCEID As String = "EXCHANGERATESOURCEID"
  End Module
End Namespace
