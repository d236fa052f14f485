' Column names for the result rows; CLIENTID drives CacheItem's row filter.
Namespace DAL.Silos.TaxReturn_CopyFromList
  Public Module Fields

    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEARFULLNAME As String = "TAXYEARFULLNAME"
    Public CLIENTID As String = "CLIENTID"

  End Module
End Namespace
