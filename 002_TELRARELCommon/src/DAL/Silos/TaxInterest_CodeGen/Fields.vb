' Names the columns of the TaxInterest_CodeGen result set. CacheItem.ApplyLinq reads ISACTIVE
' through this module when it filters to active rows.
Namespace DAL.Silos.TaxInterest_CodeGen
Public Module Fields

    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDINTERESTAMT As String = "USDINTERESTAMT"
    Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public ISUS As String = "ISUS"
    Public BANKACCOUNTNO As String = "BANKACCOUNTNO"
    Public BANKNAME As String = "BANKNAME"
    Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"

End Module
End Namespace
