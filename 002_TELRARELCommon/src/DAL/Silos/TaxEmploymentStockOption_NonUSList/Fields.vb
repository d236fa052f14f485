' Names the columns of rows in the non-US stock-option list. Each value is spelled exactly like
' its member name and is used as a DataRow field key.
Namespace DAL.Silos.TaxEmploymentStockOption_NonUSList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public COMPOSITECOMPENSATIONTYPENAME As String = "COMPOSITECOMPENSATIONTYPENAME"
    Public COMPOSITEEMPLOYERNAME As String = "COMPOSITEEMPLOYERNAME"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public EXERCISEDATE As String = "EXERCISEDATE"
    Public EXERCISEPRICE As String = "EXERCISEPRICE"
    Public GRANTDATE As String = "GRANTDATE"
    Public GRANTPRICE As String = "GRANTPRICE"
    Public TAXEMPLOYMENTSTOCKOPTIONID As String = "TAXEMPLOYMENTSTOCKOPTIONID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEXERCISEPRICE As String = "USDEXERCISEPRICE"
    Public USDGRANTPRICE As String = "USDGRANTPRICE"
    Public NOOFSHARES As String = "NOOFSHARES"
    Public VESTDATE As String = "VESTDATE"
    Public COMPOSITEEXERCISEEXCHANGERATEDATETEXT As String = "COMPOSITEEXERCISEEXCHANGERATEDATETEXT"
    Public COMPOSITEGRANTEXCHANGERATEDATETEXT As String = "COMPOSITEGRANTEXCHANGERATEDATETEXT"
End Module
End Namespace
