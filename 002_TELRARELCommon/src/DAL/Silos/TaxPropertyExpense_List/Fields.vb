' Column names for the TaxPropertyExpense_List result rows, used as DataRow field keys;
' CacheItem.ApplyLinq looks up TAXPROPERTYID here when filtering cached rows.
Namespace DAL.Silos.TaxPropertyExpense_List
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public EXPENSEAMT As String = "EXPENSEAMT"
    Public TAXPROPERTYEXPENSEID As String = "TAXPROPERTYEXPENSEID"
    ''' <summary>
    ''' ApplyLinq reads this column as Integer? and keeps only rows equal to the requested
    ''' TaxPropertyID.
    ''' </summary>
    Public TAXPROPERTYID As String = "TAXPROPERTYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
    Public COMPOSITEEXPENSETEXT As String = "COMPOSITEEXPENSETEXT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
    Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
