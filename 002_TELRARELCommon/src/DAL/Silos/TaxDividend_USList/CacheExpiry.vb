' Declares an empty class with no members or behaviour.
Namespace DAL.Silos.TaxDividend_USList
    Public Class CacheExpiry

    End Class
End Namespace
