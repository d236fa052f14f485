' Column names of the currency result set; ApplyLinq filters cached rows by the id and flag
' columns.
Namespace DAL.Silos.Currency
Public Module Fields
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public CURRENCYID As String = "CURRENCYID"
    Public CCHCURRENCYTEXT As String = "CCHCURRENCYTEXT"
    Public ISCLIENTPRICE As String = "ISCLIENTPRICE"
    Public ISNOTUSD As String = "ISNOTUSD"
End Module
End Namespace
