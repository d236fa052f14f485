' Declares an empty class with no members, fields or behaviour in this namespace.
Namespace DAL.Silos.TaxPayment_USStateSimpleList

    Public Class CacheExpiry

    End Class

End Namespace
