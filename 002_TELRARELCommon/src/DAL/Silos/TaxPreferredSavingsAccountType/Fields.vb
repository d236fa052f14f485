Namespace DAL.Silos.TaxPreferredSavingsAccountType

''' <summary>
''' Column names for reading rows of this result; each value matches its field name, and ApplyLinq
''' reads the type ID column through it.
''' </summary>
Public Module Fields
    Public TAXPREFERREDSAVINGSACCOUNTTYPEID As String = "TAXPREFERREDSAVINGSACCOUNTTYPEID"
    Public TAXPREFERREDSAVINGSACCOUNTTYPENAME As String = "TAXPREFERREDSAVINGSACCOUNTTYPENAME"
    Public ISISA As String = "ISISA"
    Public ISOTHER As String = "ISOTHER"
    Public ISRESP As String = "ISRESP"
    Public ISTFSA As String = "ISTFSA"
    Public COUNTRYID As String = "COUNTRYID"

End Module

End Namespace
