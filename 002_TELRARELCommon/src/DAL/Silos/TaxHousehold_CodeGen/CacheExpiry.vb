' Declares the TaxHousehold_CodeGen CacheExpiry class, which has no members.
Namespace DAL.Silos.TaxHousehold_CodeGen
  Public Class CacheExpiry

  End Class
End Namespace
