' Declares an empty CacheExpiry class for this silo, with no members.
Namespace DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod
Public Class CacheExpiry
End Class
End Namespace
