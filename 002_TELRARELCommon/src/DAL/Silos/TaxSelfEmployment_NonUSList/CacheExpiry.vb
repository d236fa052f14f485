' Declares an empty CacheExpiry class for the non-US list silo.
Namespace DAL.Silos.TaxSelfEmployment_NonUSList
    Public Class CacheExpiry
    End Class
End Namespace
