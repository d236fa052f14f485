' Declares a CacheExpiry class in this namespace that has no members.
Namespace DAL.Silos.TaxDependentProvider_TSJTypeCodeGen
  Public Class CacheExpiry

  End Class
End Namespace
