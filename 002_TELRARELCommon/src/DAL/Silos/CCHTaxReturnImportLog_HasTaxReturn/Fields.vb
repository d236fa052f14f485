' Result column names, held as public string fields.
Namespace DAL.Silos.CCHTaxReturnImportLog_HasTaxReturn

  Public Module Fields
    Public CCHRETURNID As String = "CCHRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
  End Module

End Namespace
