' Names the columns of tax expense rows as shared strings, so DataRow lookups such as ApplyLinq's
' CLIENTID filter use one spelling.
Namespace DAL.Silos.TaxExpense
''' <summary>
''' Columns are looked up by name, so each value must match a column of the loaded DataTable or
''' row.Field throws.
''' </summary>
Public Module Fields
    Public EXPENSEAMT As String = "EXPENSEAMT"
    Public EXPENSETYPEID As String = "EXPENSETYPEID"
    Public TAXEXPENSEID As String = "TAXEXPENSEID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public CURRENCYID As String = "CURRENCYID"
    ''' <summary>
    ''' ApplyLinq reads this column as a nullable integer; a row whose value is null passes the
    ''' row-security filter for every user.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
    Public EXPENSECATEGORYID As String = "EXPENSECATEGORYID"
    Public OTHEREXPENSETEXT As String = "OTHEREXPENSETEXT"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public ISOTHER As String = "ISOTHER"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public USDEXPENSEAMT As String = "USDEXPENSEAMT"
    Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
