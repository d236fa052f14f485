' Declares an empty class with no members or behaviour.
Namespace DAL.Silos.TaxYear_CCHTaxReturnImport

Public Class CacheExpiry


End Class

End Namespace
