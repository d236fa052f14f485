' Declares an empty CacheExpiry class for this silo, with no members.
Namespace DAL.Silos.TaxGift_FromPersonList
Public Class CacheExpiry

End Class
End Namespace
