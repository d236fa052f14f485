' Declares an empty class in the same namespace.
Namespace DAL.Silos.TaxReturnTypeCaption_All
Public Class CacheExpiry

End Class

End Namespace
