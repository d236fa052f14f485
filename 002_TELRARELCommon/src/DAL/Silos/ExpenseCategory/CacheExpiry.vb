' Declares an empty expense category class with no members or behaviour.
Namespace DAL.Silos.ExpenseCategory
Public Class CacheExpiry

End Class
End Namespace
