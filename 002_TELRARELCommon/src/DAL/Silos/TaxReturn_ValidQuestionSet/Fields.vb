' Column names of the valid question set result; CLIENTID drives the row-security filter.
Namespace DAL.Silos.TaxReturn_ValidQuestionSet
Public Module Fields
    Public MENUITEMSCREENFULLNAME As String = "MENUITEMSCREENFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public WINSCREENID As String = "WINSCREENID"
    Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
