' Declares an empty cache-expiry class for the TaxInterest_CodeGen data.
Namespace DAL.Silos.TaxInterest_CodeGen
Public Class CacheExpiry

End Class
End Namespace
