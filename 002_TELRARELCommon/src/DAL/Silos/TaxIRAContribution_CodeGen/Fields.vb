' Names the columns of TaxIRAContribution_CodeGen result tables. ApplyLinq reads the ISACTIVE and
' ISNOTACTIVE flags through these names when filtering.
Namespace DAL.Silos.TaxIRAContribution_CodeGen
Public Module Fields

   Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
   Public ISACTIVE As String = "ISACTIVE"
   Public ISNOTACTIVE As String = "ISNOTACTIVE"
   Public PAGENO As String = "PAGENO"
   Public TAXRETURNID As String = "TAXRETURNID"
   Public ROTHCONTRIBUTIONAMT As String = "ROTHCONTRIBUTIONAMT"
   Public TRADITIONALCONTRIBUTIONAMT As String = "TRADITIONALCONTRIBUTIONAMT"

End Module
End Namespace
