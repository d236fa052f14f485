' Declares an empty CacheExpiry class that has no members.
Namespace DAL.Silos.TaxExpense_NonUSExpenseSimpleList
Public Class CacheExpiry
End Class
End Namespace
