Namespace DAL.Silos.TaxIRAContribution
''' <summary>
''' Column names used to read result rows. A name that differs from the procedure's column breaks
''' every lookup that uses it.
''' </summary>
Public Module Fields

   Public CLIENTID As String = "CLIENTID"
   Public CONTRIBUTIONAMT As String = "CONTRIBUTIONAMT"
   Public IRATYPEID As String = "IRATYPEID"
   Public TAXIRACONTRIBUTIONID As String = "TAXIRACONTRIBUTIONID"
   Public TAXRETURNID As String = "TAXRETURNID"
   Public TSJTYPEID As String = "TSJTYPEID"
   Public CONTRIBUTIONFULLNAME As String = "CONTRIBUTIONFULLNAME"
   Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
   Public PRIORYEARCONTRIBUTIONAMT As String = "PRIORYEARCONTRIBUTIONAMT"
   Public HASPROFORMADATA As String = "HASPROFORMADATA"

End Module
End Namespace
