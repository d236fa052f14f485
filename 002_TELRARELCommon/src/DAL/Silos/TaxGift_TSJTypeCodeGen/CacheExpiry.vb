' Declares an empty CacheExpiry class that has no members.
Namespace DAL.Silos.TaxGift_TSJTypeCodeGen
Public Class CacheExpiry

End Class
End Namespace
