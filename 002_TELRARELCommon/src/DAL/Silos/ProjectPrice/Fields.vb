' Names the columns of the project price result set as string keys, which ApplyLinq uses to read
' filter values from each cached DataRow.
Namespace DAL.Silos.ProjectPrice

Public Module Fields
  Public CALENDARYEAR As String = "CALENDARYEAR"
  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public CURRENCYID As String = "CURRENCYID"
  Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
  Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
  Public PROJECTPRICEID As String = "PROJECTPRICEID"
  Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
  Public PROJECTTYPEID As String = "PROJECTTYPEID"
  Public STANDARDPRICE As String = "STANDARDPRICE"
  Public HASPRICE As String = "HASPRICE"
End Module
End Namespace
