' Gives TaxCapitalGainProperty data one place for its column names, each a string equal to its own
' identifier, used to read fields from DataRows such as those in the cached MasterData table.
' CacheItem.ApplyLinq reads CLIENTID through this module, so changing that entry's string changes
' which column the security filter looks up.
Namespace DAL.Silos.TaxCapitalGainProperty
  ''' <summary>
  ''' Members are plain Public String fields rather than Const. Any code can therefore reassign one
  ''' at run time, changing every later lookup that uses it. They also cannot appear where a
  ''' constant expression is required, such as attribute arguments or optional parameter defaults.
  ''' </summary>
  Public Module Fields
    Public PROPERTYADDRESSID As String = "PROPERTYADDRESSID"
    Public PURCHASEDATE As String = "PURCHASEDATE"
    Public PURCHASEPRICE As String = "PURCHASEPRICE"
    Public SALEDATE As String = "SALEDATE"
    Public SALEPRICE As String = "SALEPRICE"
    Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public CURRENCYID As String = "CURRENCYID"
    Public PROPERTYFULLADDRESS As String = "PROPERTYFULLADDRESS"
    ''' <summary>
    ''' ApplyLinq keeps a row when this column is null or when its value is in the user's permitted
    ''' client list.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
#Region "Common fields"
    ' Common fields representing common answers, so only the answer ID are enough to be present here
    Public EVERRENTEDYNANSWERID As String = "EVERRENTEDYNANSWERID"
#End Region
#Region "Calculated fields"
    ''' <summary>
    ''' Names in this region are looked up exactly like the stored ones, and nothing here computes
    ''' them. Each must match a column the loaded table actually has, because DataRow.Field throws
    ''' for an unknown column name.
    ''' </summary>
    Public TAXCAPITALGAINPROPERTYFULLNAME As String = "TAXCAPITALGAINPROPERTYFULLNAME"
    Public HOMEEXCLUSIONYNANSWERID As String = "HOMEEXCLUSIONYNANSWERID"
    Public OTHERSALEYNANSWERID As String = "OTHERSALEYNANSWERID"
    Public PRIMARYRESIDENCEYNANSWERID As String = "PRIMARYRESIDENCEYNANSWERID"
    Public ISOWNED2YEARS As String = "ISOWNED2YEARS"
    Public PROPERTYIMPROVEMENTYNANSWERID As String = "PROPERTYIMPROVEMENTYNANSWERID"
    Public NOOFRENTALDAYS As String = "NOOFRENTALDAYS"
    Public SALEEXPENSETEXT As String = "SALEEXPENSETEXT"
    Public HASSALEEXPENSEAMT As String = "HASSALEEXPENSEAMT"
    Public SALEEXPENSEAMT As String = "SALEEXPENSEAMT"
    Public SETTLEMENTAMT As String = "SETTLEMENTAMT"
    Public SETTLEMENTCURRENCYID As String = "SETTLEMENTCURRENCYID"
    Public SETTLEMENTDATE As String = "SETTLEMENTDATE"
    Public SETTLEMENTYNANSWERID As String = "SETTLEMENTYNANSWERID"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public HASADDRESSID As String = "HASADDRESSID"
    Public HASNOADDRESSID As String = "HASNOADDRESSID"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public VERSIONNO As String = "VERSIONNO"
    Public ISVERSION2ORGREATER As String = "ISVERSION2ORGREATER"
    Public SETTLEMENT_ISYES As String = "SETTLEMENT_ISYES"
    Public MORTGAGEORIGINATIONDATE As String = "MORTGAGEORIGINATIONDATE"
    Public ISUS As String = "ISUS"
    ''' <summary>
    ''' The USD-prefixed names are separate columns from their unprefixed counterparts such as
    ''' PURCHASEPRICE, so each needs its own entry.
    ''' </summary>
    Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
    Public USDSALEPRICE As String = "USDSALEPRICE"
    Public USDSETTLEMENTAMT As String = "USDSETTLEMENTAMT"
    Public USDSETTLEMENTAMTDIFF As String = "USDSETTLEMENTAMTDIFF"
    Public MORTGAGELASTNEGOTIATEDDATE As String = "MORTGAGELASTNEGOTIATEDDATE"
    Public USDMORTGAGEORIGINATIONAMT As String = "USDMORTGAGEORIGINATIONAMT"
    Public COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT As String = "COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT"
    Public COMPOSITEPURCHASEEXCHANGERATEDATETEXT As String = "COMPOSITEPURCHASEEXCHANGERATEDATETEXT"
    Public COMPOSITESALEEXCHANGERATEDATETEXT As String = "COMPOSITESALEEXCHANGERATEDATETEXT"
    Public COMPOSITESETTLEMENTEXCHANGERATEDATETEXT As String = "COMPOSITESETTLEMENTEXCHANGERATEDATETEXT"
    Public USDSALEEXPENSEAMT As String = "USDSALEEXPENSEAMT"
#End Region
  End Module
End Namespace
