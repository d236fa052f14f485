' Declares an empty CacheExpiry class for the simple list silo.
Namespace DAL.Silos.TaxSelfEmployment_NonUSSimpleList
    Public Class CacheExpiry
    End Class
End Namespace
