' Column names for this namespace's list data, each a string equal to its identifier. Being Const,
' they are fixed at compile time, cannot be reassigned, and can be used in attributes and other
' constant expressions.
Namespace DAL.Silos.TaxCapitalGainProperty_List
  Public Module Fields
    Public Const CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public Const ISSPOUSE As String = "ISSPOUSE"
    Public Const SALEEXPENSEAMT As String = "SALEEXPENSEAMT"
    Public Const TAXRETURNID As String = "TAXRETURNID"
    Public Const TOTALUSDIMPROVEMENTAMT As String = "TOTALUSDIMPROVEMENTAMT"
    Public Const USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
    Public Const USDSALEPRICE As String = "USDSALEPRICE"
  End Module
End Namespace
