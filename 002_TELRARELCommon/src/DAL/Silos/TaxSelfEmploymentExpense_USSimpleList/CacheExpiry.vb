' Declares a class with no members in this silo's namespace.
Namespace DAL.Silos.TaxSelfEmploymentExpense_USSimpleList
Public Class CacheExpiry
End Class
End Namespace
