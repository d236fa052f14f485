' Names the columns of the TaxHomeHistory_CodeGen result; ApplyLinq uses ISSPOUSE and ISTAXPAYER
' as row keys.
Namespace DAL.Silos.TaxHomeHistory_CodeGen

  Public Module Fields
    Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public ISSPOUSE As String = "ISSPOUSE"
    Public ISTAXPAYER As String = "ISTAXPAYER"
    Public ENDDATEUSTEXT As String = "ENDDATEUSTEXT"
    Public STARTDATEUSTEXT As String = "STARTDATEUSTEXT"
  End Module

End Namespace
