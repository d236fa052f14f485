' Column names for the code-generation data, each a string equal to its identifier. Unlike the
' Const names in TaxCapitalGainProperty_List.Fields, these are mutable Public String fields, so
' they cannot serve where a constant expression is required.
Namespace DAL.Silos.TaxCapitalGainProperty_CodeGen
  Public Module Fields
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public ISSPOUSE As String = "ISSPOUSE"
    Public SALEEXPENSEAMT As String = "SALEEXPENSEAMT"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TOTALUSDIMPROVEMENTAMT As String = "TOTALUSDIMPROVEMENTAMT"
    Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
    Public USDSALEPRICE As String = "USDSALEPRICE"
#Region "Common fields"
    Public HOMEEXCLUSION_ISYES As String = "HOMEEXCLUSION_ISYES"
    Public PAGENO As String = "PAGENO"
    Public PRIMARYRESIDENCE_ISNO As String = "PRIMARYRESIDENCE_ISNO"
    Public PURCHASEDATEUSTEXT As String = "PURCHASEDATEUSTEXT"
    Public SALEDATEUSTEXT As String = "SALEDATEUSTEXT"
#End Region
  End Module
End Namespace
