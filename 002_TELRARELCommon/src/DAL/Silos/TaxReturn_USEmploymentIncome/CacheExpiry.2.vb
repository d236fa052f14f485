' Declares an empty CacheExpiry class with no members or behavior.
Namespace DAL.Silos.TaxReturn_USEmploymentIncome
Public Class CacheExpiry
End Class
End Namespace
