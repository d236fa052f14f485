' Column-name constants for exchange rate source rows, including the ISFILEIMPORT column that
' ApplyLinq filters on.
Namespace DAL.Silos.ExchangeRateSource
Public Module Fields
	Public EXCHANGERATESOURCEID As String = "EXCHANGERATESOURCEID"
	Public EXCHANGERATESOURCENAME As String = "EXCHANGERATESOURCENAME"
	Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
	Public ISFILEIMPORT As String = "ISFILEIMPORT"
End Module
End Namespace
