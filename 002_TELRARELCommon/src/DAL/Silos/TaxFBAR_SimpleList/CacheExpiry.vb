' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.TaxFBAR_SimpleList

Public Class CacheExpiry
End Class

End Namespace
