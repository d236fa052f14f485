' Declares an empty class in the silo namespace; it has no members.
Namespace DAL.Silos.TaxExpense_USList

Public Class CacheExpiry

End Class
End Namespace
