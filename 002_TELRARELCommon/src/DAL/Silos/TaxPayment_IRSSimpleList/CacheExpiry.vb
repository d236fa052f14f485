' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.TaxPayment_IRSSimpleList
Public Class CacheExpiry

  End Class

End Namespace
