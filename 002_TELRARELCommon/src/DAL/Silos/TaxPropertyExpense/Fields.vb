' Column-name constants for tax property expense result tables, so row fields are looked up by one
' shared name rather than by repeated string literals; CacheItem.ApplyLinq reads CLIENTID from
' here for its row-security filter.
Namespace DAL.Silos.TaxPropertyExpense
Public Module Fields
    Public EXPENSEAMT as String = "EXPENSEAMT"
    Public EXPENSETYPEID as String = "EXPENSETYPEID"
    Public TAXPROPERTYEXPENSEID as String = "TAXPROPERTYEXPENSEID"
    Public TAXPROPERTYID as String = "TAXPROPERTYID"
    Public TAXRETURNID as String = "TAXRETURNID"
    ''' <summary>
    ''' ApplyLinq filters on this column; a row whose CLIENTID is null passes the row-security check
    ''' for every user.
    ''' </summary>
    Public CLIENTID as String = "CLIENTID"
    Public PROPERTYEXPENSEFULLNAME as String = "PROPERTYEXPENSEFULLNAME"
    Public CURRENCYID as String = "CURRENCYID"
    Public OTHEREXPENSETEXT as String = "OTHEREXPENSETEXT"
    Public TAXRETURNSTATUSID_ISFINAL as String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN as String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public EXPENSETYPENAME as String = "EXPENSETYPENAME"
    Public PROPERTYSHORTADDRESS as String = "PROPERTYSHORTADDRESS"
    Public ISOTHER as String = "ISOTHER"
    Public EXCHANGERATE as String = "EXCHANGERATE"
    Public USDEXPENSEAMT as String = "USDEXPENSEAMT"
    Public PRIORYEAREXPENSEAMTUSD as String = "PRIORYEAREXPENSEAMTUSD"
    Public HASPROFORMADATA as String = "HASPROFORMADATA"
    Public EXCHANGERATETEXT as String = "EXCHANGERATETEXT"
End Module
End Namespace
