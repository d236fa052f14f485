' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.TaxReturn_SubTitleList
Public Class CacheExpiry

End Class
End Namespace
