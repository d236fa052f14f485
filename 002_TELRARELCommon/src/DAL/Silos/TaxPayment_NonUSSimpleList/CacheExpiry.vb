' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.TaxPayment_NonUSSimpleList

Public Class CacheExpiry

End Class

End Namespace
