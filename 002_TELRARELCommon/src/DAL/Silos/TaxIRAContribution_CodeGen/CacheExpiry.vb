' Declares an empty CacheExpiry class for the TaxIRAContribution_CodeGen silo.
Namespace DAL.Silos.TaxIRAContribution_CodeGen
Public Class CacheExpiry

End Class
End Namespace
