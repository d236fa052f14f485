' Declares an empty CacheExpiry class for the list silo, with no members.
Namespace DAL.Silos.TaxUnemploymentBenefit_List
Public Class CacheExpiry

End Class
End Namespace
