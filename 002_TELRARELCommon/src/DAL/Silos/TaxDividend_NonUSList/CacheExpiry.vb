' Declares CacheExpiry, a class with no members.
Namespace DAL.Silos.TaxDividend_NonUSList
Public Class CacheExpiry

End Class
End Namespace
