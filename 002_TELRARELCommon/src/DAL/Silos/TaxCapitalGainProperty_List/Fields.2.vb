' Column names of the TaxCapitalGainProperty_List result set, kept as strings whose values equal
' their names so rows can be read by column, the way row.Field reads the SimpleList columns. A
' misspelt value would make such a lookup fail, so each string must match the column returned
' exactly.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxCapitalGainProperty_List

    Public Module Fields
        ''' <summary>
        ''' In the SimpleList cache the column of this same name is the one checked against a user's
        ''' permitted client IDs.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public EVERRENTED_YNANSWERNAME As String = "EVERRENTED_YNANSWERNAME"
        Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
        Public PURCHASEDATE As String = "PURCHASEDATE"
        Public PURCHASEPRICE As String = "PURCHASEPRICE"
        Public SALEDATE As String = "SALEDATE"
        Public SALEPRICE As String = "SALEPRICE"
        Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        ''' <summary>
        ''' Each USD-prefixed name pairs with an unprefixed amount column of the same stem, such as
        ''' PURCHASEPRICE and USDPURCHASEPRICE.
        ''' </summary>
        Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
        Public USDSALEPRICE As String = "USDSALEPRICE"
        Public HOMEEXCLUSION_YNANSWERNAME As String = "HOMEEXCLUSION_YNANSWERNAME"
        Public OTHERSALE_YNANSWERNAME As String = "OTHERSALE_YNANSWERNAME"
        Public PRIMARYRESIDENCE_YNANSWERNAME As String = "PRIMARYRESIDENCE_YNANSWERNAME"
        Public PROPERTYIMPROVEMENT_YNANSWERNAME As String = "PROPERTYIMPROVEMENT_YNANSWERNAME"
        Public SALEEXPENSEAMT As String = "SALEEXPENSEAMT"
        Public SETTLEMENT_YNANSWERNAME As String = "SETTLEMENT_YNANSWERNAME"
        Public SETTLEMENTAMT As String = "SETTLEMENTAMT"
        Public SETTLEMENTCURRENCYCODE As String = "SETTLEMENTCURRENCYCODE"
        Public SETTLEMENTDATE As String = "SETTLEMENTDATE"
        Public TSJTYPENAME As String = "TSJTYPENAME"
        Public SHORTSALEEXPENSETEXT As String = "SHORTSALEEXPENSETEXT"
        Public USDSETTLEMENTAMT As String = "USDSETTLEMENTAMT"
        Public USDSETTLEMENTAMTDIFF As String = "USDSETTLEMENTAMTDIFF"
        Public MORTGAGELASTNEGOTIATEDDATE As String = "MORTGAGELASTNEGOTIATEDDATE"
        Public MORTGAGEORIGINATIONDATE As String = "MORTGAGEORIGINATIONDATE"
        Public USDMORTGAGEORIGINATIONAMT As String = "USDMORTGAGEORIGINATIONAMT"
        Public SALECURRENCYCODE As String = "SALECURRENCYCODE"
        ''' <summary>
        ''' The COMPOSITE…TEXT names each pair with a date or amount group above: mortgage
        ''' origination, purchase, sale and settlement.
        ''' </summary>
        Public COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT As String = "COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT"
        Public COMPOSITEPURCHASEEXCHANGERATEDATETEXT As String = "COMPOSITEPURCHASEEXCHANGERATEDATETEXT"
        Public COMPOSITESALEEXCHANGERATEDATETEXT As String = "COMPOSITESALEEXCHANGERATEDATETEXT"
        Public COMPOSITESETTLEMENTEXCHANGERATEDATETEXT As String = "COMPOSITESETTLEMENTEXCHANGERATEDATETEXT"
        Public USDSALEEXPENSEAMT As String = "USDSALEEXPENSEAMT"
    End Module

End Namespace
