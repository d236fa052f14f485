' Declares an empty class with no members, so it has no behaviour.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Public Class CacheExpiry

End Class
End Namespace
