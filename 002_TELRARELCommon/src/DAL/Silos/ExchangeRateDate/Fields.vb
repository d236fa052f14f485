' Column-name constants for exchange rate date data rows; each value equals its own name, so rows
' can be indexed without typing literals.
Namespace DAL.Silos.ExchangeRateDate
Public Module Fields

    Public CURRENCYID As String = "CURRENCYID"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public EXCHANGERATEDATE As String = "EXCHANGERATEDATE"
    Public EXCHANGERATEDATEID As String = "EXCHANGERATEDATEID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public EXCHANGERATESOURCEID As String = "EXCHANGERATESOURCEID"
    Public ISFILEIMPORT As String = "ISFILEIMPORT"

End Module
End Namespace
