' Declares an empty CacheExpiry class; it has no members and clears nothing.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxExpense_FEIEExpenseSimpleList
Public Class CacheExpiry

End Class
End Namespace
