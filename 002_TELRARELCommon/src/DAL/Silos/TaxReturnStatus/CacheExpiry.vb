' Declares an empty class with no members or behaviour.
Namespace DAL.Silos.TaxReturnStatus
    Public Class CacheExpiry
    End Class
End Namespace
